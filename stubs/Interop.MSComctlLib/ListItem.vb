' Stand-in for the common controls' list item (this machine has no ActiveX): the members the
' hit list reads from the item under the cursor.
Public Interface ListItem
    Property ToolTipText() As String
    ReadOnly Property Index() As Integer
    Property Tag() As Object
End Interface
