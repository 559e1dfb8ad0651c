' Holds the main window's designer-managed controls and their disposal, together with state that
' other members of the form use: the selected paint tool, helper forms, the default palette
' collections, grid and hatch bitmap arrays, a font dialog, a counter for numbering new icons, the
' preview placement and menu enable flags. It also declares Win32 entry points for reading INI
' values, extracting icons, loading a module, reading its resources, copying memory and
' enumerating resource names. A resource read runs in a fixed order: load the module, find the
' resource, load it, lock it, copy its bytes, then free the module.
Option Strict On

Imports System
Imports System.Text
Imports System.Drawing.Printing
Imports System.Math
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

#Const CONFIRMFLAG = 1 '------------------------------------------------- ＃定数

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Contained components are released only when disposing is True, meaning Dispose was
        ' called explicitly and not from a finalizer, where other managed objects may already be
        ' gone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs whether or not components exists, so the window handle and child
        ' controls are always released.
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are declared WithEvents, Handles clauses bind to them, and assigning a
    ''' new instance moves those handlers to the new control.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem_AddNewIconFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_AddNewIconFileCMS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_SaveAsImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton_Dot As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_Fill As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_Syringe As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_SuperSyringe As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_Line As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_Square As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_Circle As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_SquareFill As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_CircleFill As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_Text As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripMenuItem_Preview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_HelpM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Version As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_OpenExe As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents MyListItem21 As MiroTo.MyListItem2
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripMenuItem_Window As System.Windows.Forms.ToolStripMenuItem

#Region "固有変数" '======================================================================

    ''' <summary>
    ''' The tool is kept as an Integer. Under Option Strict On an enum value widens into it
    ''' implicitly, but reading it back as the enum needs an explicit CType.
    ''' </summary>
    Public CmdPaintTool As Integer '- ペイントツールEnum


    '-------------------------------------------------------------------------------
    ' 各種フォーム
    '-------------------------------------------------------------------------------

    Private frmCurrentColorForm As CurrentColorForm
    ''' <summary>
    ''' Field initializers run in the constructor, so these New forms exist as soon as MainForm
    ''' does. frmCurrentColorForm and frmPreviewForm stay Nothing until they are assigned.
    ''' </summary>
    Private frmColorPaletteForm As New ColorPaletteForm
    Private frmSuperSyringeForm As New SuperSyringeForm
    Private frmPreviewForm As PreviewForm
    Friend frmEnvironment As New EnvironmentForm

    '-------------------------------------------------------------------------------
    ' 標準パレット定義
    '-------------------------------------------------------------------------------

    Friend colDefPalette2 As New Collection
    ''' <summary>
    ''' These are VB Collection objects, so their indexes start at 1 and not 0.
    ''' </summary>
    Friend colDefPalette16 As New Collection
    Friend colDefPalette256 As New Collection
    Friend colCulcPalette256 As New Collection

    '-------------------------------------------------------------------------------
    ' ペイントエリアグリッド線
    '-------------------------------------------------------------------------------

    Friend bmpGrid(9) As Bitmap

    '-------------------------------------------------------------------------------
    ' ペイントエリアハッチングパターン
    '-------------------------------------------------------------------------------

    Friend bmpHatchBack(9) As Bitmap

    '-------------------------------------------------------------------------------
    ' ペイントエリアカレントフォント格納
    '-------------------------------------------------------------------------------

    Friend frmFont As New FontDialog

    '-------------------------------------------------------------------------------
    ' 新規アイコン番号採番用
    '-------------------------------------------------------------------------------

    Friend NewIconSum As Integer '- 現在の数


    '-------------------------------------------------------------------------------
    '- プレビューウィンドウ
    '-------------------------------------------------------------------------------

    Friend rcPreview As New System.Drawing.Rectangle(-1000, -1000, -1000, -1000) '- プレビューエリア
    ''' <summary>
    ''' This flag pairs with rcPreview, which starts at -1000 for position, width and height. That
    ''' negative size is not a usable area until it is assigned.
    ''' </summary>
    Friend boPreviewVisible As Boolean '- プレビューウィンドウを表示

    Friend boEnd As Boolean

    '-------------------------------------------------------------------------------
    ' ToolStripMenuItem のEnabledのプロパティ
    '-------------------------------------------------------------------------------

    Private boToolStripMenuItemEnabled As Boolean = True

    '-------------------------------------------------------------------------------
    ' ContextMenuStrip1(ToolStripMenuItemと同期)
    '-------------------------------------------------------------------------------

    Private boContextMenuStrip1Enabled As Boolean = True

    '-------------------------------------------------------------------------------
    ' ToolStripMenuItem_MultiIconのEnabledのプロパティ
    '-------------------------------------------------------------------------------

    Private boToolStripMenuItem_MultiIconEnabled As Boolean = True

#End Region

#Region "外部 DLL アクセス用 API 宣言" '=============

    ''' <summary>
    ''' With CharSet.Auto the Unicode entry point is used. The StringBuilder needs a capacity of at
    ''' least nSize, and the return value is the number of characters copied, not counting the
    ''' terminator.
    ''' </summary>
    <DllImport("KERNEL32.DLL", EntryPoint:="GetPrivateProfileString", CharSet:=CharSet.Auto)> _
    Public Shared Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function

    ''' <summary>
    ''' This returns an icon handle, or 0 if there is none. Passing -1 as nIconIndex returns the
    ''' number of icons in the file instead.
    ''' </summary>
    <DllImport("SHELL32.dll", EntryPoint:="ExtractIcon")> _
    Private Shared Function ExtractIcon(ByVal hInst As Integer, ByVal lpszExeFileName As String, ByVal nIconIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' This is the ANSI entry point. With the flag LOAD_LIBRARY_AS_DATAFILE (2) the module is
    ''' mapped for resource access without running its code. Each returned handle has to be released
    ''' with FreeLibrary.
    ''' </summary>
    Private Declare Function LoadLibraryEx Lib "kernel32.dll" Alias "LoadLibraryExA" (ByVal lpLibFileName As String, ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer

    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As Integer) As Integer

    ''' <summary>
    ''' This takes the handle returned by FindResource. LockResource then turns the result into a
    ''' pointer to the resource bytes.
    ''' </summary>
    Private Declare Function LoadResource Lib "kernel32.dll" (ByVal hModule As Integer, ByVal hResInfo As Integer) As Integer

    Private Declare Function LockResource Lib "kernel32.dll" (ByVal hResData As Integer) As Integer

    ''' <summary>
    ''' lpType is a numeric resource type, for example 3 for RT_ICON or 14 for RT_GROUP_ICON. A
    ''' numeric name can be passed as a string such as "#1".
    ''' </summary>
    Private Declare Function FindResource Lib "kernel32.dll" Alias "FindResourceA" (ByVal hModule As Integer, ByVal lpName As String, ByVal lpType As Integer) As Integer

    ''' <summary>
    ''' This gives the byte count to copy from the pointer returned by LockResource.
    ''' </summary>
    Private Declare Function SizeofResource Lib "kernel32" (ByVal hInstance As Integer, ByVal hResourceInfo As Integer) As Integer

    ''' <summary>
    ''' RtlMoveMemory handles overlapping source and destination correctly, and iSize is in bytes.
    ''' </summary>
    Public Declare Sub memcpy Lib "kernel32" Alias "RtlMoveMemory" (ByVal pDest As IntPtr, ByVal pSrc As IntPtr, ByVal iSize As Integer)

    ''' <summary>
    ''' This copies Length bytes from the pointer into a new string without any character
    ''' conversion. lstrlenA supplies that length for a null-terminated ANSI string.
    ''' </summary>
    Private Declare Function SysAllocStringByteLen Lib "oleaut32.dll" (ByVal Pointer As Integer, ByVal Length As Integer) As String

    Private Declare Function lstrlenA Lib "kernel32.dll" (ByVal Pointer As Integer) As Integer

    ''' <summary>
    ''' Both arguments are ByRef IntPtr, so the copy reads and writes the IntPtr variables
    ''' themselves. Length should therefore be the size of a pointer.
    ''' </summary>
    Private Declare Sub CopyMemory Lib "kernel32.dll" Alias "RtlMoveMemory" (ByRef Destination As IntPtr, ByRef Source As IntPtr, ByVal Length As Integer)

    ''' <summary>
    ''' EnumResNameProc is called once for each name, and returning False from it stops the
    ''' enumeration. The delegate must stay referenced until this call returns. A numeric type is
    ''' passed as New IntPtr(n).
    ''' </summary>
    Public Declare Function EnumResourceNames Lib "kernel32.dll" Alias "EnumResourceNamesA" (ByVal hModule As IntPtr, ByVal lpszType As IntPtr, ByVal lpEnumFunc As EnumResNameProc, ByVal lParam As IntPtr) As Boolean

#End Region

End Class
