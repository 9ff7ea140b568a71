Imports GALRIRIX.Interop.Application1C.Interfaces
Imports GALRIRIX.KmImport

Namespace GALRIRIX.GARTARO.Interop

    ''' <summary>
    ''' Reads the balances of one account of 1C accounting at a date: one item per value of the
    ''' account's subconto (groups are skipped), or one item for the whole account when it is kept
    ''' without subconto. A subclass names the account and makes the item.
    ''' </summary>
    Public MustInherit Class BaseImporter
        Implements IKmImportFrom1C

        Private ReadOnly _accountCode As String
        Private ReadOnly _subcontoKind As String
        Private _hasNext As Boolean
        Protected Server1C As IServer1C
        Protected Totals As IBookkeepingTotals

        ''' <param name="subcontoKind">The kind of subconto the account is kept by; "" for none.</param>
        Protected Sub New(ByVal accountCode As String, Optional ByVal subcontoKind As String = "")
            _accountCode = accountCode
            _subcontoKind = subcontoKind
        End Sub

        ''' <summary>The item for the current subconto value (Nothing for an account without subconto) and its final debit balance.</summary>
        Protected MustOverride Function CreateItem(ByVal subconto As ISubconto, ByVal balance As Double) As IKmItem

        Public Property Interrupt As Boolean Implements IKmImportFrom1C.Interrupt

        Public Sub DoQuery(ByVal Server1C As IServer1C) Implements IKmImportFrom1C.DoQuery
            DoQuery(Date.Today, Server1C)
        End Sub

        Public Sub DoQuery(ByVal ItogiOnDate As Date, ByVal Server1C As IServer1C) Implements IKmImportFrom1C.DoQuery
            Me.Server1C = Server1C
            Totals = Server1C.CreateBookkeepingTotals()
            If _subcontoKind <> String.Empty Then Totals.UseSubconto(_subcontoKind)
            _hasNext = Totals.DoQuery(ItogiOnDate, ItogiOnDate, _accountCode)
            If _hasNext AndAlso _subcontoKind <> String.Empty Then Totals.SelectSubconto()
        End Sub

        ''' <summary>Nothing when the items are over or Interrupt is set.</summary>
        Public Function GetNextKmItem() As IKmItem Implements IKmImportFrom1C.GetNextKmItem
            If Interrupt OrElse Not _hasNext Then Return Nothing
            If _subcontoKind = String.Empty Then
                _hasNext = False
                Return CreateItem(Nothing, Totals.FDB())
            End If
            While Totals.GetSubconto()
                Dim subconto As ISubconto = Totals.Subconto()
                If Not subconto.IsGroup() Then Return CreateItem(subconto, Totals.FDB())
            End While
            _hasNext = False
            Return Nothing
        End Function

        ''' <summary>An attribute of the catalog item that the subconto value is.</summary>
        Protected Function GetAttrib(ByVal catalog As String, ByVal subconto As ISubconto, ByVal name As String) As Object
            Dim reference As IReference = Server1C.CreateReference("Справочник." & catalog)
            reference.FindByCode(subconto.Code, 0)
            Return reference.GetAttrib(name)
        End Function

        ''' <summary>The comment of an imported item; the material import finds repeats by its "Код ...".</summary>
        Protected Shared Function Comment(ByVal subconto As ISubconto) As String
            Return String.Format("Импортировано из 1С. Код {0}.", subconto.Code)
        End Function

    End Class

    ''' <summary>An item of 1C with no more than the common fields (work in progress, VAT).</summary>
    Public Class KmItem1C
        Inherits KmItem

        Private ReadOnly _typeKM As typeKM

        Public Sub New(ByVal type As typeKM)
            _typeKM = type
        End Sub

        Public Overrides ReadOnly Property TypeKM As typeKM
            Get
                Return _typeKM
            End Get
        End Property
    End Class

    ''' <summary>Money of 1C: the cash desk or a bank account.</summary>
    Public Class KmItemMoney1C
        Inherits KmItem
        Implements IKmItemMoney

        Public Property MoneyType As MoneyAccountType Implements IKmItemMoney.MoneyType
        Public Property Valuta As String = "рубль" Implements IKmItemMoney.Valuta
        Public Property BankAccount As IBankAccountRefItem Implements IKmItemMoney.BankAccount
        Public Property TypeAccount As String = String.Empty Implements IKmItemMoney.TypeAccount

        Public Overrides ReadOnly Property TypeKM As typeKM
            Get
                Return typeKM.Money
            End Get
        End Property
    End Class

    Public Class BankAccountRefItem1C
        Implements IBankAccountRefItem

        Public Property name As String Implements IBankAccountRefItem.name
        Public Property code As String Implements IBankAccountRefItem.code
        Public Property Account As String Implements IBankAccountRefItem.Account
        Public Property Bank As IBankRefItem Implements IBankAccountRefItem.Bank
    End Class

    Public Class BankRefItem1C
        Implements IBankRefItem

        Public Property name As String Implements IBankRefItem.name
        Public Property code As String Implements IBankRefItem.code
        Public Property bik As String Implements IBankRefItem.bik
        Public Property legaladdress As String Implements IBankRefItem.legaladdress
        Public Property phone As String Implements IBankRefItem.phone
        Public Property corr As String Implements IBankRefItem.corr
    End Class

End Namespace
