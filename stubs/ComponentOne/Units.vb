' Stand-in for ComponentOne's C1.C1Preview units, enums and small value types (see README).
Namespace C1.C1Preview

    Public Enum UnitTypeEnum
        Auto = 0
        Twips = 1
        Twip = 1
        Document = 2
        Inch = 3
        Mm = 4
        Pixel = 5
        Point = 7
        Cm = 10
    End Enum

    Public Enum AlignHorzEnum
        Left
        Center
        Right
        Justify
    End Enum

    Public Enum AlignVertEnum
        Top
        Center
        Bottom
    End Enum

    Public Enum FlowAlignEnum
        Near = 1
        Center = 2
        Far = 3
    End Enum

    Public Enum SplitBehaviorEnum
        Never
        SplitIfNeeded
    End Enum

    Public Enum TableSizingModeEnum
        Auto
        Fixed
    End Enum

    Public Enum BreakEnum
        None
        Page
    End Enum

    Public Enum BusyStateEnum
        Ready
        Busy
    End Enum

    Public Enum MeasurementDeviceEnum
        Screen
        Printer
    End Enum

    Public Enum StorageType
        Memory
        TempFile
    End Enum

    ''' <summary>A length with its unit; Auto (the default) means "computed by the layout".</summary>
    Public Structure Unit
        Public ReadOnly Value As Double
        Public ReadOnly Units As UnitTypeEnum

        Public Sub New(ByVal value As Double, ByVal units As UnitTypeEnum)
            Me.Value = value
            Me.Units = units
        End Sub

        ''' <summary>Reads "12", "2.5cm", "16mm", "1in", "10pt", "720tw", "3px" or "1doc"; any
        ''' other text is Auto.</summary>
        Public Sub New(ByVal text As String)
            Dim m = System.Text.RegularExpressions.Regex.Match(If(text, "").Trim().ToLowerInvariant(), "^(-?[0-9]*\.?[0-9]+)\s*(cm|mm|in|pt|tw|px|doc)?$")
            If m.Success Then
                Value = Double.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
                Units = UnitTypeEnum.Point
                Select Case m.Groups(2).Value
                    Case "cm" : Units = UnitTypeEnum.Cm
                    Case "mm" : Units = UnitTypeEnum.Mm
                    Case "in" : Units = UnitTypeEnum.Inch
                    Case "tw" : Units = UnitTypeEnum.Twips
                    Case "px" : Units = UnitTypeEnum.Pixel
                    Case "doc" : Units = UnitTypeEnum.Document
                End Select
            End If
        End Sub

        Public ReadOnly Property IsAuto() As Boolean
            Get
                Return Units = UnitTypeEnum.Auto
            End Get
        End Property

        Friend Shared Function PointsPer(ByVal units As UnitTypeEnum, Optional ByVal dpi As Double = 96) As Double
            Select Case units
                Case UnitTypeEnum.Twips : Return 1 / 20
                Case UnitTypeEnum.Document : Return 72 / 300
                Case UnitTypeEnum.Inch : Return 72
                Case UnitTypeEnum.Mm : Return 72 / 25.4
                Case UnitTypeEnum.Cm : Return 72 / 2.54
                Case UnitTypeEnum.Pixel : Return 72 / dpi
                Case UnitTypeEnum.Auto : Return 0
                Case Else : Return 1
            End Select
        End Function

        ''' <summary>The length in the given unit (pixels at the given dpi); Auto gives 0.</summary>
        Public Function ConvertUnit(ByVal units As UnitTypeEnum, Optional ByVal dpi As Double = 96) As Double
            Return Value * PointsPer(Me.Units) / PointsPer(units, dpi)
        End Function

        Friend ReadOnly Property Points() As Double
            Get
                Return Value * PointsPer(Units)
            End Get
        End Property

        Public Shared Widening Operator CType(ByVal text As String) As Unit
            Return New Unit(text)
        End Operator

        Public Shared Widening Operator CType(ByVal points As Double) As Unit
            Return New Unit(points, UnitTypeEnum.Point)
        End Operator

        Public Overrides Function ToString() As String
            Return If(IsAuto, "auto", Value.ToString(Globalization.CultureInfo.InvariantCulture) & Units.ToString().ToLowerInvariant())
        End Function
    End Structure

    Public Structure RectangleD
        Public X, Y, Width, Height As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double)
            Me.X = x : Me.Y = y : Me.Width = width : Me.Height = height
        End Sub

        Public Function ToRectangleF() As RectangleF
            Return New RectangleF(CSng(X), CSng(Y), CSng(Width), CSng(Height))
        End Function
    End Structure

    ''' <summary>A 1-based range of pages.</summary>
    Public Class OutputRange
        Public ReadOnly FromPage, ToPage As Integer

        Public Sub New(ByVal fromPage As Integer, ByVal toPage As Integer)
            Me.FromPage = fromPage
            Me.ToPage = toPage
        End Sub
    End Class

    Public Class LongOperationEventArgs
        Inherits EventArgs
        Private ReadOnly _complete As Double

        Public Sub New(ByVal complete As Double)
            _complete = complete
        End Sub

        ''' <summary>The share of the operation done, 0 to 1.</summary>
        Public ReadOnly Property Complete() As Double
            Get
                Return _complete
            End Get
        End Property

        Public Property Cancel() As Boolean
    End Class

End Namespace
