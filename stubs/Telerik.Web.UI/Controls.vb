' Stand-ins for the Telerik controls the dialog uses (a commercial suite no registry serves):
' only the members the page uses, and no partial updates.
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class RadScriptManager
    Inherits ScriptManager
End Class

Public Class RadAjaxManager
    Inherits Control
End Class

Public Class RadAjaxPanel
    Inherits Panel
End Class

Public Class RadCodeBlock
    Inherits Control
End Class

' Shows and reads SelectedDate as a short date in Culture.
Public Class RadDatePicker
    Inherits TextBox

    Protected Format As String = "d"

    Public Property SelectedDate As Date?
        Get
            If Text = "" Then Return Nothing
            Return Date.Parse(Text, Culture)
        End Get
        Set(value As Date?)
            Text = If(value.HasValue, value.Value.ToString(Format, Culture), "")
        End Set
    End Property

    Public Property Culture As CultureInfo
        Get
            Return New CultureInfo(CStr(If(ViewState("Culture"), CultureInfo.CurrentCulture.Name)))
        End Get
        Set(value As CultureInfo)
            Dim shown As Date? = SelectedDate
            ViewState("Culture") = value.Name
            SelectedDate = shown
        End Set
    End Property

    Public Sub Clear()
        Text = ""
    End Sub
End Class

Public Class RadTimePicker
    Inherits RadDatePicker

    Public Sub New()
        Format = "t"
    End Sub
End Class
