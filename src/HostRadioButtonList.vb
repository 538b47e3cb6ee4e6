' Mono's RadioButtonList renders every item enabled; this one renders an item whose Enabled is
' False disabled, as ASP.NET does.
Public Class HostRadioButtonList
    Inherits RadioButtonList

    Protected Overrides Sub RenderItem(itemType As ListItemType, repeatIndex As Integer, repeatInfo As RepeatInfo, writer As HtmlTextWriter)
        If Not Items(repeatIndex).Enabled Then Items(repeatIndex).Attributes("disabled") = "disabled"
        MyBase.RenderItem(itemType, repeatIndex, repeatInfo, writer)
    End Sub
End Class
