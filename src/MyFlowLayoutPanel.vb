''' <summary>
''' The multi-icon list: one MyListItem per image format of the active icon window, named by its
''' key (the format text).
''' </summary>
Public Class MyFlowLayoutPanel
    Inherits UserControl

    Friend WithEvents FlowLayoutPanel1 As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True}
    Private selectedkey_ As String

    Public Event ItemClick(ByVal keyname As String)

    Public Sub New()
        Me.Controls.Add(FlowLayoutPanel1)
    End Sub

    ''' <summary>The key of the selected item.</summary>
    Public Property SelectedKey As String
        Get
            Return selectedkey_
        End Get
        Set(ByVal value As String)
            selectedkey_ = value
            For Each c As Control In FlowLayoutPanel1.Controls
                If TypeOf c Is MyListItem Then DirectCast(c, MyListItem).Selected = (c.Name = value)
            Next
        End Set
    End Property

    Public Sub Add(ByVal keyname As String, ByVal bmp As Bitmap, ByVal text As String, ByVal boSelected As Boolean)
        Dim item As New MyListItem(Me)
        item.Name = keyname
        item.ListKeyname = keyname
        item.ListPicture = bmp
        item.ListText = text
        item.Selected = boSelected
        FlowLayoutPanel1.Controls.Add(item)
    End Sub

    ''' <summary>Orders the items as the format combo: by colour depth, then the largest size first.</summary>
    Public Sub Sort()
        Dim sl As New SortedList
        For Each c As Control In FlowLayoutPanel1.Controls
            Dim parts() As String = Split(c.Name, " - ")
            Dim size() As String = Split(parts(0), "×")
            Dim rank As Integer = Array.IndexOf(strIconFormatText, " - " & parts(1))
            sl.Add(String.Format("{0}{1:D4}{2:D4}", rank, 9999 - CInt(size(0)), 9999 - CInt(size(1))), c)
        Next
        For i As Integer = 0 To sl.Count - 1
            FlowLayoutPanel1.Controls.SetChildIndex(CType(sl.GetByIndex(i), Control), i)
        Next
    End Sub

    Public Sub MyListItemClick(ByVal keyname As String)
        RaiseEvent ItemClick(keyname)
    End Sub
End Class
