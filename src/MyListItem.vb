''' <summary>
''' Shows one list entry as a picture, a text label and a selection frame inside a
''' MyFlowLayoutPanel, and is identified by ListKeyname. A click on any part, or on the item itself,
''' raises MyClick with that key. The item handles its own event by passing the key to the parent
''' panel's MyListItemClick, so the constructor must receive that panel. The picture is cloned on
''' both set and get, so the item and its callers each own and dispose their own bitmap.
''' </summary>
Public Class MyListItem

    Private ParentControl As MyFlowLayoutPanel
    Private listkeyname_ As String

    Public Delegate Sub MyClickEventHandler(keyname As String)

    Public Event MyClick As MyClickEventHandler

    Public Property ListKeyname As String
        Get
            Return listkeyname_
        End Get
        Set(value As String)
            listkeyname_ = value
        End Set
    End Property

    Public Property ListText As String
        Get
            Return Label1.Text
        End Get
        Set(value As String)
            Label1.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Reading this before a picture has been set fails, because there is no image to clone.
    ''' </summary>
    Public Property ListPicture As Bitmap
        Get
            Return CType(MyListPictureBox1.Image.Clone(), Bitmap)
        End Get
        Set(value As Bitmap)
            If Not MyListPictureBox1.Image Is Nothing Then
                MyListPictureBox1.Image.Dispose()
            End If
            MyListPictureBox1.Image = CType(value.Clone(), Image)
        End Set
    End Property

    Public Property Selected As Boolean
        Get
            Return MyListSelecter1.Selected
        End Get
        Set(value As Boolean)
            MyListSelecter1.Selected = value
        End Set
    End Property

    Public Sub New(ByRef prmParent As MyFlowLayoutPanel)
        MyBase.New()

        ' この呼び出しが必要です。

        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        ParentControl = prmParent
    End Sub

    Private Sub MyListPictureBox1_Click(sender As Object, e As EventArgs) Handles MyListPictureBox1.Click
        RaiseEvent MyClick(ListKeyname)
    End Sub

    Private Sub MyListSelecter1_Click(sender As Object, e As EventArgs) Handles MyListSelecter1.Click
        RaiseEvent MyClick(ListKeyname)
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        RaiseEvent MyClick(ListKeyname)
    End Sub

    Private Sub MyListItem_Click(sender As Object, e As EventArgs) Handles MyBase.Click
        RaiseEvent MyClick(ListKeyname)
    End Sub

    Private Sub MyListItem_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Reparenting places the label inside the selecter, so the label's location is measured
        ' from the selecter's corner and it is drawn over it.
        Me.Label1.Parent = Me.MyListSelecter1
    End Sub

    Private Sub MyListItem_MyClick(keyname As String) Handles Me.MyClick
        ParentControl.MyListItemClick(keyname)
    End Sub
End Class
