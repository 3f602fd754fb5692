Imports System.Windows.Forms
Imports SelraVex

''' <summary>
''' Captures one dragged row from a Grid or a ListView, with its cells joined by tabs in Text for
''' the target control.
''' </summary>
Public Class DraggedItem

#Region "Variables"
    Private m_Grid As Grid
    Private m_ListItem As ListViewItem
    Private m_Index As Integer
    Private m_Text As String
    Private m_ControlType As ControlTypeEnum
#End Region

#Region "Constructors"
    Public Sub New(ByVal Grid As Grid, ByVal Index As Integer)
        m_Grid = Grid
        m_Index = Index
        m_ControlType = ControlTypeEnum.Grid
        m_Text = Grid.Cell(Index, 1).Text
        m_ListItem = New ListViewItem
        m_ListItem.Text = Grid.Cell(Index, 1).Text

        ' Column 0 is left out. With columns 1 to 3 holding a, b, c, Text becomes a, tab, b, tab,
        ' c and the item gets two subitems.
        For i As Integer = 2 To Grid.Cols - 1
            m_Text &= Chr(9) & Grid.Cell(Index, i).Text
            m_ListItem.SubItems.Add(Grid.Cell(Index, i).Text)
        Next
    End Sub

    Public Sub New(ByVal ListItem As ListViewItem)
        m_ListItem = ListItem
        m_ControlType = ControlTypeEnum.ListView
        m_Text = ListItem.SubItems(0).Text
        For i As Integer = 1 To ListItem.SubItems.Count - 1
            m_Text &= Chr(9) & ListItem.SubItems(i).Text
        Next
    End Sub
#End Region

#Region "Properties"
    '<summary>
    'Obtiene el tipo de control
    '</summary>
    Public ReadOnly Property ControlType() As ControlTypeEnum
        Get
            Return m_ControlType
        End Get
    End Property

    '<summary>
    'Muestra el texto que se desea transferir al control destino
    '</summary>
    Public ReadOnly Property Text() As String
        Get
            Return m_Text
        End Get
    End Property

    '<summary>
    'Obtiene el control ListViewItem. Esta propiedad solo es utilizada cuando el origen del drag and drop es un ListView
    '</summary>
    Public ReadOnly Property ListItem() As ListViewItem
        Get
            Return m_ListItem
        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub Remove()
        If m_ControlType = ControlTypeEnum.Grid Then
            ' The row is removed by the index captured at construction, so the grid must not have
            ' shifted rows since.
            m_Grid.RemoveItem(m_Index)
            m_Grid.Cell(0, 0).SetFocus()
            m_ListItem = Nothing
        Else
            m_ListItem.ListView.Items.Remove(m_ListItem)
        End If
    End Sub
#End Region

#Region "Emuns"
    'Tipo de control
    Public Enum ControlTypeEnum As Byte
        Grid = 0
        ListView = 1
    End Enum
#End Region
End Class
