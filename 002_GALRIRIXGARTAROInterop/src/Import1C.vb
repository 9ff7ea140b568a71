' Each class binds BaseImporter to one accounting account code and, where the account has one, a
' subconto kind, then turns each balance row into the matching import item. BaseImporter drives
' the query and calls CreateItem once for each non-group subconto value, or once with Nothing for
' accounts without a subconto. Extra attributes are read through GetAttrib, which performs a fresh
' catalog lookup by code for every attribute it reads.
Imports GALRIRIX.Interop.Application1C.Interfaces
Imports GALRIRIX.KmImport

Namespace GALRIRIX.GARTARO.Interop

    ''' <summary>Fixed assets: account 01 by ОсновныеСредства, with their group (ГруппаОС) for the group filter.</summary>
    Public Class OSImport1C
        Inherits BaseImporter

        Public Sub New()
            MyBase.New("01", "ОсновныеСредства")
        End Sub

        ''' <summary>
        ''' group is late-bound, so Identifier() is resolved at run time on the 1C value of
        ''' ГруппаОС. Count is always 1, and both PriceBalance and EndCost take the debit balance.
        ''' </summary>
        Protected Overrides Function CreateItem(ByVal subconto As ISubconto, ByVal balance As Double) As IKmItem
            Dim group As Object = GetAttrib("ОсновныеСредства", subconto, "ГруппаОС")
            Return New KmItemOS With {.Name = subconto.Description, .InventoryNumber = subconto.Code, .Count = 1,
                                      .PriceBalance = balance, .EndCost = balance, .IdentifierGroupOS = group.Identifier(),
                                      .Comment = Comment(subconto)}
        End Function
    End Class

    ''' <summary>Materials: account 10 by Материалы.</summary>
    Public Class MaterialImport1C
        Inherits BaseImporter

        Public Sub New()
            MyBase.New("10", "Материалы")
        End Sub

        ''' <summary>
        ''' The subconto code becomes the inventory number, and Comment carries the same code into
        ''' the item's comment.
        ''' </summary>
        Protected Overrides Function CreateItem(ByVal subconto As ISubconto, ByVal balance As Double) As IKmItem
            Return New KmItemMaterial With {.Name = subconto.Description, .InventoryNumber = subconto.Code,
                                            .PriceBalance = balance, .Comment = Comment(subconto)}
        End Function
    End Class

    ''' <summary>Input VAT: the balance of account 19 as one item.</summary>
    Public Class NDSImport1C
        Inherits BaseImporter

        Public Sub New()
            MyBase.New("19")
        End Sub

        ''' <summary>
        ''' subconto is Nothing here because no subconto kind was given, so the name is fixed and no
        ''' Comment is set.
        ''' </summary>
        Protected Overrides Function CreateItem(ByVal subconto As ISubconto, ByVal balance As Double) As IKmItem
            Return New KmItem1C(typeKM.NDS) With {.Name = "НДС", .PriceBalance = balance}
        End Function
    End Class

    ''' <summary>Investments in non-current assets: account 08 by ОбъектыСтроительства.</summary>
    Public Class WorkInProcImport1C
        Inherits BaseImporter

        Public Sub New()
            MyBase.New("08", "ОбъектыСтроительства")
        End Sub

        ''' <summary>
        ''' The item is a generic KmItem1C whose only type-specific part is WorkInProcess. The
        ''' fields are filled the same way as for materials.
        ''' </summary>
        Protected Overrides Function CreateItem(ByVal subconto As ISubconto, ByVal balance As Double) As IKmItem
            Return New KmItem1C(typeKM.WorkInProcess) With {.Name = subconto.Description, .InventoryNumber = subconto.Code,
                                                            .PriceBalance = balance, .Comment = Comment(subconto)}
        End Function
    End Class

    ''' <summary>Receivables: account 62 by Контрагенты, with the debitor's INN and address.</summary>
    Public Class DebtorDeptsImport1C
        Inherits BaseImporter

        Public Sub New()
            MyBase.New("62", "Контрагенты")
        End Sub

        ''' <summary>
        ''' Two GetAttrib calls mean two catalog lookups for each counterparty. CStr followed by
        ''' Trim strips the surrounding spaces from the INN and the address.
        ''' </summary>
        Protected Overrides Function CreateItem(ByVal subconto As ISubconto, ByVal balance As Double) As IKmItem
            Return New KmItemDebtorDebt With {.Name = subconto.Description, .PriceBalance = balance,
                                              .INN = CStr(GetAttrib("Контрагенты", subconto, "ИНН")).Trim(),
                                              .Adress = CStr(GetAttrib("Контрагенты", subconto, "ЮридическийАдрес")).Trim(),
                                              .Comment = Comment(subconto)}
        End Function
    End Class

    ''' <summary>The cash desk: the balance of account 50 as one item.</summary>
    Public Class CashMoneyImport1C
        Inherits BaseImporter

        Public Sub New()
            MyBase.New("50")
        End Sub

        ''' <summary>
        ''' The subconto is Nothing for account 50, so Comment(subconto) cannot be used here. The
        ''' item gets the fixed name Касса.
        ''' </summary>
        Protected Overrides Function CreateItem(ByVal subconto As ISubconto, ByVal balance As Double) As IKmItem
            Return New KmItemMoney1C With {.Name = "Касса", .MoneyType = MoneyAccountType.CASH, .PriceBalance = balance}
        End Function
    End Class

    ''' <summary>Settlement accounts: account 51 by БанковскиеСчета, with the account number and its bank.</summary>
    Public Class BankMoneyImport1C
        Inherits BaseImporter

        Public Sub New()
            MyBase.New("51", "БанковскиеСчета")
        End Sub

        ''' <summary>
        ''' bank is the late-bound catalog value of the account's Банк attribute. Its Code fills
        ''' both code and bik, and the address, phones and correspondent account are read from it
        ''' directly.
        ''' </summary>
        Protected Overrides Function CreateItem(ByVal subconto As ISubconto, ByVal balance As Double) As IKmItem
            Dim bank As Object = GetAttrib("БанковскиеСчета", subconto, "Банк")
            Dim bankItem As New BankRefItem1C With {.name = bank.Description, .code = bank.Code, .bik = bank.Code,
                                                    .legaladdress = CStr(bank.GetAttrib("Адрес")).Trim(),
                                                    .phone = CStr(bank.GetAttrib("Телефоны")).Trim(),
                                                    .corr = CStr(bank.GetAttrib("КоррСчет")).Trim()}
            Dim account As New BankAccountRefItem1C With {.name = subconto.Description, .code = subconto.Code, .Bank = bankItem,
                                                          .Account = CStr(GetAttrib("БанковскиеСчета", subconto, "НомерСчета")).Trim()}
            ' Every imported account gets TypeAccount Расчетный. Valuta keeps its default of
            ' рубль.
            Return New KmItemMoney1C With {.Name = subconto.Description, .MoneyType = MoneyAccountType.BANK, .PriceBalance = balance,
                                           .BankAccount = account, .TypeAccount = "Расчетный", .Comment = Comment(subconto)}
        End Function
    End Class

End Namespace
