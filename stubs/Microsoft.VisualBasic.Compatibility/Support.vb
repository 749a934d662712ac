' Stand-in for the members of the VB6 compatibility library that the program calls (the library
' is not on this machine): twips and pixels, font changes, array copies, the program's folder
' and the check box control array.

Public Module Support
    ''' <summary>Twips per pixel at the 96 dots per inch that the program was laid out for.</summary>
    Private Const TwipsPerPixel As Double = 15

    Public Function PixelsToTwipsX(ByVal X As Double) As Double
        Return X * TwipsPerPixel
    End Function

    Public Function PixelsToTwipsY(ByVal Y As Double) As Double
        Return Y * TwipsPerPixel
    End Function

    Public Function TwipsToPixelsX(ByVal X As Double) As Double
        Return X / TwipsPerPixel
    End Function

    Public Function TwipsToPixelsY(ByVal Y As Double) As Double
        Return Y / TwipsPerPixel
    End Function

    Public Function FontChangeName(ByVal CurrentFont As Font, ByVal Name As String) As Font
        Return New Font(Name, CurrentFont.Size, CurrentFont.Style)
    End Function

    Public Function FontChangeSize(ByVal CurrentFont As Font, ByVal Size As Single) As Font
        Return New Font(CurrentFont.FontFamily, Size, CurrentFont.Style)
    End Function

    Public Function FontChangeBold(ByVal CurrentFont As Font, ByVal Bold As Boolean) As Font
        Return New Font(CurrentFont, If(Bold, CurrentFont.Style Or FontStyle.Bold, CurrentFont.Style And Not FontStyle.Bold))
    End Function

    Public Function FontChangeItalic(ByVal CurrentFont As Font, ByVal Italic As Boolean) As Font
        Return New Font(CurrentFont, If(Italic, CurrentFont.Style Or FontStyle.Italic, CurrentFont.Style And Not FontStyle.Italic))
    End Function

    Public Function CopyArray(ByVal Source As Array) As Array
        Return If(Source Is Nothing, Nothing, DirectCast(Source.Clone(), Array))
    End Function

    ''' <summary>The folder the program started from.</summary>
    Public Function GetPath() As String
        Return Application.StartupPath
    End Function
End Module

''' <summary>
''' A control array of check boxes: each box has an index, events of every box are raised with
''' the box as sender, and Load adds a new box copied from the first.
''' </summary>
Public Class CheckBoxArray
    Inherits System.ComponentModel.Component
    Implements System.ComponentModel.ISupportInitialize
    Private ReadOnly mBoxes As New SortedDictionary(Of Short, CheckBox)

    Public Event CheckStateChanged As EventHandler

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Container.Add(Me)
    End Sub

    Public Sub SetIndex(ByVal o As CheckBox, ByVal Index As Short)
        mBoxes(Index) = o
        AddHandler o.CheckStateChanged, AddressOf OnCheckStateChanged
    End Sub

    Public Function GetIndex(ByVal o As CheckBox) As Short
        For Each pair As KeyValuePair(Of Short, CheckBox) In mBoxes
            If pair.Value Is o Then Return pair.Key
        Next
        Return -1
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Short) As CheckBox
        Get
            Return mBoxes(Index)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mBoxes.Count
        End Get
    End Property

    ''' <summary>Adds a hidden box at Index, with the look of the lowest-indexed box and in its container.</summary>
    Public Sub Load(ByVal Index As Short)
        Dim model As CheckBox = mBoxes.Values.First()
        Dim box As New CheckBox With {.Font = model.Font, .BackColor = model.BackColor, .ForeColor = model.ForeColor,
            .FlatStyle = model.FlatStyle, .Size = model.Size, .Text = model.Text, .Visible = False, .Name = model.Name & "_" & Index}
        model.Parent.Controls.Add(box)
        SetIndex(box, Index)
    End Sub

    Private Sub OnCheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent CheckStateChanged(sender, e)
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
    End Sub
End Class
