Namespace My.Resources
    ''' <summary>
    ''' The about box's texts, read from the Strings resources.
    ''' </summary>
    Friend Module Strings

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Strings", GetType(Strings).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ProductName() As String
            Get
                Return ResourceManager.GetString("ProductName")
            End Get
        End Property

        Friend ReadOnly Property ProductVers() As String
            Get
                Return ResourceManager.GetString("ProductVers")
            End Get
        End Property

        Friend ReadOnly Property font_Tahoma() As String
            Get
                Return ResourceManager.GetString("font_Tahoma")
            End Get
        End Property

        Friend ReadOnly Property Web_site_name() As String
            Get
                Return ResourceManager.GetString("Web_site_name")
            End Get
        End Property

        Friend ReadOnly Property Unregister() As String
            Get
                Return ResourceManager.GetString("Unregister")
            End Get
        End Property

        Friend ReadOnly Property OK() As String
            Get
                Return ResourceManager.GetString("OK")
            End Get
        End Property

        Friend ReadOnly Property resource_Icon() As String
            Get
                Return ResourceManager.GetString("resource_Icon")
            End Get
        End Property

        Friend ReadOnly Property IDS_StringAboutForm() As String
            Get
                Return ResourceManager.GetString("IDS_StringAboutForm")
            End Get
        End Property

        Friend ReadOnly Property IDS_StringAboutPanel() As String
            Get
                Return ResourceManager.GetString("IDS_StringAboutPanel")
            End Get
        End Property

        Friend ReadOnly Property IDS_StringAboutButton() As String
            Get
                Return ResourceManager.GetString("IDS_StringAboutButton")
            End Get
        End Property

        Friend ReadOnly Property IDS_StringAboutLabel1() As String
            Get
                Return ResourceManager.GetString("IDS_StringAboutLabel1")
            End Get
        End Property

        Friend ReadOnly Property IDS_StringAboutLabel3() As String
            Get
                Return ResourceManager.GetString("IDS_StringAboutLabel3")
            End Get
        End Property

        Friend ReadOnly Property IDS_StringAboutLabel4() As String
            Get
                Return ResourceManager.GetString("IDS_StringAboutLabel4")
            End Get
        End Property

        Friend ReadOnly Property IDS_StringAboutLabel8() As String
            Get
                Return ResourceManager.GetString("IDS_StringAboutLabel8")
            End Get
        End Property

        Friend ReadOnly Property IDS_StringAboutLabel10() As String
            Get
                Return ResourceManager.GetString("IDS_StringAboutLabel10")
            End Get
        End Property

        Friend ReadOnly Property IDS_StringAboutPictureBox() As String
            Get
                Return ResourceManager.GetString("IDS_StringAboutPictureBox")
            End Get
        End Property

        Friend ReadOnly Property IDS_StringAboutPictureBox2() As String
            Get
                Return ResourceManager.GetString("IDS_StringAboutPictureBox2")
            End Get
        End Property

    End Module
End Namespace
