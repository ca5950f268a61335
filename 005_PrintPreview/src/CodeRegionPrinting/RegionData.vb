Namespace CodeRegionPrinting
    Friend NotInheritable Class RegionData
        Friend NotInheritable Class Entry
        End Class
    End Class
End Namespace
