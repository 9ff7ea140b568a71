Imports System.Globalization
Imports System.Runtime.InteropServices
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GARTARO.Data.CS.LivingWage.Model

Namespace GARTARO.Data.CS.LivingWage.Forms
''' <summary>
''' The page that works out the living wage to pay the citizen debtor (and dependants); the page
''' asks the program through the bridge and hands the sum back (SetSumLivingWage, then OK).
''' </summary>
<ComVisible(True)>
Public Class FormCalculationLivingWageMinimum
    Inherits WebBrowserFormBase

    Private ReadOnly _bridge As ILivingWageBridge
    Private ReadOnly _deptor As DeptorDS

    ''' <summary>The sum the page worked out (after OK).</summary>
    Public sumLivingWage As Decimal

    Public Sub New(ByVal manProcId As Guid, ByVal deptor As DeptorDS, ByVal bridge As ILivingWageBridge)
        _bridge = bridge
        _deptor = deptor
        Text = "Расчёт суммы прожиточного минимума"
        AddHandler Load, Sub() WebBrowser.Navigate(PathHelper.GetPath("LivingWage/index.html"))
    End Sub

    Public Overrides Function GetFormName() As String
        Return "livingWage"
    End Function

    Public Overrides Sub CloseForm()
        Close()
    End Sub

    ''' <summary>The debtor's region, the page's first question.</summary>
    Public Function GetDeptorRegion() As String
        If _deptor.Deptor.Count = 0 Then Return String.Empty
        Return DBCommon.StringDBValue(_deptor.Deptor(0), "region1")
    End Function

    Public Function OpenDeptorProps() As String
        Return _bridge.OpenDeptorProps()
    End Function

    Public Function OpenDependetsDeptorProps() As String
        Return _bridge.OpenDependetsDeptorProps()
    End Function

    Public Function GetLivingWageDeptor(ByVal region As String) As String
        Return _bridge.GetLivingWageDeptor(region)
    End Function

    Public Sub OpenEditRegionInDataMart(ByVal region As String)
        _bridge.OpenEditRegionInDataMart(region)
    End Sub

    Public Sub OpenReglamentURL(ByVal region As String)
        _bridge.OpenReglamentURL(region)
    End Sub

    ''' <summary>The page's result (a number, "1234.56" or "1 234,56"); closes with OK.</summary>
    Public Sub SetSumLivingWage(ByVal sum As String)
        Dim value As Decimal
        If Not Decimal.TryParse(sum, NumberStyles.Number, CultureInfo.InvariantCulture, value) Then
            value = Decimal.Parse(sum, NumberStyles.Number, CultureInfo.GetCultureInfo("ru-RU"))
        End If
        sumLivingWage = value
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
