Namespace SelraVex
    ''' <summary>
    ''' The grid's image list, indexed from 1 or by key (keys ignore case). Each image is kept in a
    ''' file of its own, so the source file may be deleted after Add; an unknown key or index throws.
    ''' </summary>
    Public Class Images
        Private ReadOnly _items As New Collection

        Public Sub Add(ByVal fileName As String, ByVal key As String)
            Dim copy As String = IO.Path.GetTempFileName()
            IO.File.Copy(fileName, copy, True)
            Store(New ImageItem(key, copy))
        End Sub

        Public Sub Add(ByVal picture As System.Drawing.Image, ByVal key As String)
            Dim copy As String = IO.Path.GetTempFileName()
            picture.Save(copy, Imaging.ImageFormat.Png)
            Store(New ImageItem(key, copy))
        End Sub

        ''' <summary>An image added under a key already in the list replaces the old one.</summary>
        Private Sub Store(ByVal item As ImageItem)
            If _items.Contains(item.Key) Then _items.Remove(item.Key)
            _items.Add(item, item.Key)
        End Sub

        Public Function Item(ByVal index As Integer) As ImageItem
            Return CType(_items(index), ImageItem)
        End Function

        Public Function Item(ByVal key As String) As ImageItem
            Return CType(_items(key), ImageItem)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
    End Class

    ''' <summary>An entry of the image list: the picture, its key and the file that holds its bytes.</summary>
    Public Class ImageItem
        Private ReadOnly _file As String
        Private ReadOnly _format As Integer

        Public ReadOnly Property Key As String
        Public ReadOnly Property Picture As Bitmap

        Friend Sub New(ByVal key As String, ByVal file As String)
            Me.Key = key
            _file = file
            Dim data As Byte() = IO.File.ReadAllBytes(file)
            Picture = New Bitmap(New IO.MemoryStream(data))
            If data.Length > 1 AndAlso data(0) = &HFF AndAlso data(1) = &HD8 Then _format = 5
            If data.Length > 1 AndAlso data(0) = &H89 AndAlso data(1) = &H50 Then _format = 6
        End Sub

        Public Function FilePath() As String
            Return _file
        End Function

        ''' <summary>The picture's blip type as drawing records number it: 5 JPEG, 6 PNG, 0 any other format.</summary>
        Public Function GetFormat() As Integer
            Return _format
        End Function
    End Class

    ''' <summary>An item of a drop-down list that shows an image beside its text.</summary>
    Public Class ImageComboBoxItem
        Public Property Text As String
    End Class
End Namespace
