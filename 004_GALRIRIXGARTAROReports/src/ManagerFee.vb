' Computes a fee from a balance amount, an employee count, a territory factor and a security
' level, and can report the parts of that result as XML. CalculateFee passes the Input to
' CalculateParams, which fills one new Output with the banded A term, its text formula and the
' three coefficients, then combines them as (BaseFee + A) * K_emp * K_ter * K_sec rounded to a
' multiple of 100. GetManagerFeeFormulaXml reruns CalculateFee and writes each part into its own
' element. ManagerFee keeps no per-instance fields, so calls through the shared Instance or a new
' object share no state.
Imports System.Xml
Imports GALRIRIX.GARTARO.Data

''' <summary>
''' Структура, содержащая ID менеджера, процедуры, контрагента, ID манагера-процедуры
''' </summary>
Public Structure LongMgrProcID
    Friend ManProcID As Guid
    Friend ManagerID As Guid
    Friend ProcedureID As Guid
    Friend DeptorID As Guid

    Public Shared Function Create(ByVal ManProcID As Guid, ByVal ManagerID As Guid, ByVal ProcedureID As Guid, ByVal DeptorID As Guid) As LongMgrProcID
        Dim _Rez As LongMgrProcID
        _Rez.ManProcID = ManProcID
        _Rez.ManagerID = ManagerID
        _Rez.ProcedureID = ProcedureID
        _Rez.DeptorID = DeptorID
        Return _Rez
    End Function
End Structure

Public Class ManagerFee
    Private Const BaseFee As Double = 10000
    Private Const A_Base As Double = 0.0001
    Private Const A_LowK As Double = 0.000065
    Private Const A_HighK As Double = 0.00003
    ''' <summary>
    ''' A bands: up to and including A_LowLimit, A is A_Base * balance, and that band ends at 0.0001
    ''' * 300,000,000 = 30,000, which equals A_LowFee, so A has no jump there.
    ''' </summary>
    Private Const A_LowLimit As Double = 300000000
    Private Const A_HighLimit As Double = 1000000000
    Private Const A_LowFee As Double = 30000
    Private Const A_HighFee As Double = 75000

    Private Const K_emp1 As Double = 1
    Private Const K_emp1_2 As Double = 1.2
    Private Const K_emp1_4 As Double = 1.4
    Private Const K_emp1_6 As Double = 1.6
    ''' <summary>
    ''' Upper bounds are inclusive: 200 employees give 1, 201 and 1500 give 1.2, and 10,001 give
    ''' 1.6.
    ''' </summary>
    Private Const K_emp1_limit As Integer = 200
    Private Const K_emp1_2limit As Integer = 1500
    Private Const K_emp1_4limit As Integer = 10000

    Private Const K_sec1 As Double = 1
    Private Const K_sec1_1 As Double = 1.1
    Private Const K_sec1_2 As Double = 1.2
    Private Const K_sec1_25 As Double = 1.25

    Private Const K_ter1 As Double = 1

    Public Class Input
        Public _BalancePrice As Double
        Public _EmployerCount As Integer
        Public _TerritoryFactor As Double
        Public _SecurityLevel As DBCommon.SecurityLevels

        Public Sub New(ByVal balanceprice As Double, ByVal employercount As Integer, ByVal territoryfactor As Double, ByVal securitylevel As DBCommon.SecurityLevels)
            _BalancePrice = balanceprice
            _EmployerCount = employercount
            _TerritoryFactor = territoryfactor
            _SecurityLevel = securitylevel
        End Sub

    End Class
    ''' <summary>
    ''' Coefficients start at 1 and Fee at 0; CalculateParams overwrites all of them except Fee,
    ''' which CalculateFee sets.
    ''' </summary>
    Public Class Output
        Public A As Double = 0
        Public A_formula As String
        Public K_emp As Double = 1
        Public K_ter As Double = 1
        Public K_sec As Double = 1
        Public Fee As Double = 0
    End Class

    Public Sub New()
    End Sub
    Private Shared _instance As ManagerFee = Nothing
    ''' <summary>
    ''' Creates one ManagerFee on first read and returns that same object afterwards.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As ManagerFee
        Get
            If _instance Is Nothing Then _instance = New ManagerFee()
            Return _instance
        End Get
    End Property
    Private Function CalculateParams(ByVal params As Input) As Output
        Dim _Rez As New Output
        CalculateFA(params._BalancePrice, _Rez)
        _Rez.K_emp = CalculateKEmp(params._EmployerCount)
        _Rez.K_ter = CalculateKter(params._TerritoryFactor)
        _Rez.K_sec = CalculateKsec(params._SecurityLevel)
        Return _Rez
    End Function

    Private Sub CalculateFA(ByVal balance As Double, ByVal output As Output)
        If balance <= A_LowLimit Then
            ' A_formula repeats the chosen band as text, with coefficients to six decimals and
            ' amounts to two, formatted in the current culture.
            output.A_formula = A_Base.ToString("F6") + " * " + balance.ToString("F2")
            output.A = A_Base * balance
        ElseIf balance <= A_HighLimit Then
            output.A_formula = A_LowFee.ToString("F2") + " + " + A_LowK.ToString("F6") + " * (" + balance.ToString("F2") + " - " + A_LowLimit.ToString("F2") + ")"
            ' Example: balance 500,000,000 gives 30,000 + 0.000065 * 200,000,000 = 43,000.
            output.A = A_LowFee + A_LowK * (balance - A_LowLimit)
        Else
            output.A_formula = A_HighFee.ToString("F2") + " + " + A_HighK.ToString("F6") + " * (" + balance.ToString("F2") + " - " + A_HighLimit.ToString("F2") + ")"
            output.A = A_HighFee + A_HighK * (balance - A_HighLimit)
        End If
    End Sub
    Private Function CalculateKEmp(ByVal count As Integer) As Double
        If count <= K_emp1_limit Then
            Return K_emp1
        ElseIf count <= K_emp1_2limit Then
            Return K_emp1_2
        ElseIf count <= K_emp1_4limit Then
            Return K_emp1_4
        Else
            Return K_emp1_6
        End If
    End Function

    Private Function CalculateKter(ByVal territoryfactor As Double) As Double
        ' The territory factor is used as given, with no range check.
        Return territoryfactor
    End Function
    Private Function CalculateKsec(ByVal securitylevel As DBCommon.SecurityLevels) As Double
        Select Case securitylevel
            Case DBCommon.SecurityLevels.нет
                Return K_sec1
            Case DBCommon.SecurityLevels.высокий
                Return K_sec1_25
            Case DBCommon.SecurityLevels.повышенный
                Return K_sec1_2
            Case DBCommon.SecurityLevels.средний
                Return K_sec1_1
            ' Any level not listed yields 0, which makes the whole fee 0.
            Case Else
                Return 0
        End Select
    End Function
    Public Function CalculateFee(ByVal params As Input) As Output
        Dim _Rez As Output


        _Rez = CalculateParams(params)
        ' Example: A 43,000, 300 employees, territory 1, level средний: 53,000 * 1.2 * 1 * 1.1 =
        ' 69,960.
        _Rez.Fee = (BaseFee + _Rez.A) * _Rez.K_emp * _Rez.K_ter * _Rez.K_sec

        ' Rounds to the nearest 100: 69,960 / 100 = 699.6 becomes 700, so 70,000; Math.Round sends
        ' halves to the even number, so 250 becomes 200.
        _Rez.Fee = Math.Round(_Rez.Fee / 100, 0) * 100
        Return _Rez
    End Function
    ''' <summary>
    ''' Runs the full calculation again and stores each value as ToString text in the current
    ''' culture, inside CDATA under one FeeFormula root.
    ''' </summary>
    Public Function GetManagerFeeFormulaXml(ByVal params As Input) As String
        Dim calculated As Output = CalculateFee(params)
        Dim xml As New XmlDocument
        Dim root As XmlNode = xml.AppendChild(xml.CreateElement("FeeFormula"))

        root.AppendChild(xml.CreateElement("BaseFee")).AppendChild(xml.CreateCDataSection(BaseFee.ToString))
        root.AppendChild(xml.CreateElement("A")).AppendChild(xml.CreateCDataSection(calculated.A.ToString))
        root.AppendChild(xml.CreateElement("A_formula")).AppendChild(xml.CreateCDataSection(calculated.A_formula))
        root.AppendChild(xml.CreateElement("K_emp")).AppendChild(xml.CreateCDataSection(calculated.K_emp.ToString))
        root.AppendChild(xml.CreateElement("K_ter")).AppendChild(xml.CreateCDataSection(calculated.K_ter.ToString))
        root.AppendChild(xml.CreateElement("K_sec")).AppendChild(xml.CreateCDataSection(calculated.K_sec.ToString))
        root.AppendChild(xml.CreateElement("Result")).AppendChild(xml.CreateCDataSection(calculated.Fee.ToString))

        ' Returns only the element markup; no XML declaration is added.
        Return xml.OuterXml

    End Function
End Class
