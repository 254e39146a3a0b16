Imports Qdv.UserApi

Partial Public Class frmSources
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The price field of each kind of resource in the minutes, "&lt;prefix&gt;_CalculatedSellingPricePerUnit":
    ''' one per prefix, which SetOfField keeps.
    ''' </summary>
    Private Function SourceFieldsIntoMinute(ByVal c As IColumnMapping) As Boolean
        Return c.Mnemonic.EndsWith("_CalculatedSellingPricePerUnit")
    End Function

    ' The default field of the combos of the mapping sheet, one per row. WBS rows: 5 item (it names
    ' the sheet), 6 description, 7 unit, 8 unit price, 13 quantity.
    Private Function CodeComboBox(ByVal c As IColumnMapping) As Boolean
        Return c.Mnemonic = "WBS_Item"
    End Function

    Private Function WbsComboBox(ByVal c As IColumnMapping) As Boolean
        Return c.Mnemonic = "WBS_Description"
    End Function

    Private Function ItemNameComboBox(ByVal c As IColumnMapping) As Boolean
        Return c.Mnemonic = "WBS_Unit"
    End Function

    Private Function ItemDescComboBox(ByVal c As IColumnMapping) As Boolean
        Return c.Mnemonic = "WBS_SellingPriceBeforeCoeffPerUnit"
    End Function

    Private Function QuantityComboBox(ByVal c As IColumnMapping) As Boolean
        Return c.Mnemonic = "WBS_Quantity"
    End Function

    ' Minute rows: 17 description, 18 unit, 19 the row's selling price, 24 quantity.
    Private Function MinuteCodeComboBox(ByVal c As IColumnMapping) As Boolean
        Return c.Mnemonic = "Description"
    End Function

    Private Function MinuteWbsComboBox(ByVal c As IColumnMapping) As Boolean
        Return c.Mnemonic = "Unit"
    End Function

    Private Function MinuteItemNameComboBox(ByVal c As IColumnMapping) As Boolean
        Return c.Mnemonic = "TotalSellingPrice"
    End Function

    Private Function MinuteQuantityComboBox(ByVal c As IColumnMapping) As Boolean
        Return c.Mnemonic = "Quantity"
    End Function

End Class
