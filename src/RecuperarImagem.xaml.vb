' Window that lists the images stored in the Imagens table and shows the one the user selects. On
' load, each row's name becomes a ListBoxItem whose DataContext carries the row's id as text. Each
' selection change reads that id back, fetches the image bytes with a parameterized query, decodes
' them into a BitmapImage and shows the result in imgDados.
Imports System
Imports System.Data
Imports System.IO
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32


Partial Public Class RecuperarImagem
    ''' <summary>
    ''' Shared by Window_Loaded and ExibirImagem; each replaces it with a new connection and closes
    ''' it in its own Finally block.
    ''' </summary>
    Private con As SqlConnection = Nothing


    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        '#### MOSTRAR TODAS AS IMAGENS ARMAZENADAS
        Try
            con = New SqlConnection("Data Source=.\SQLEXPRESS;Initial Catalog=Cadastro;Integrated Security=True")
            con.Open()
            ' Only id and name are loaded here, which keeps the list light. Image bytes are
            ' fetched one row at a time in ExibirImagem.
            Dim da As New SqlDataAdapter("select imagemId, imagemNome from Imagens", con)
            Dim ds As New DataSet()
            da.Fill(ds, "ImgContainer")

            For Each row As DataRow In ds.Tables(0).Rows
                Dim lstItem As New ListBoxItem()
                ' Column 1 is imagemNome and column 0 is imagemId, following the order of the
                ' select list above.
                lstItem.Content = row(1).ToString()
                lstItem.DataContext = row(0).ToString()
                lstbImagens.Items.Add(lstItem)
            Next
        Catch ex As Exception
            MessageBox.Show(" Erro : " + ex.Message)
        Finally
            con.Close()
        End Try


    End Sub

    Private Sub lstbImagens_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles lstbImagens.SelectionChanged
        ExibirImagem()
    End Sub

    Private Sub ExibirImagem()
        Try
            con = New SqlConnection("Data Source=.\SQLEXPRESS;Initial Catalog=Cadastro;Integrated Security=True")
            Dim lstItem As ListBoxItem = TryCast(lstbImagens.SelectedItem, ListBoxItem)
            Dim ds As New DataSet()
            con.Open()
            Dim da As New SqlDataAdapter("Select Imagem from Imagens where imagemId=@imagemId", con)
            ' The id saved in DataContext at load time is sent as a parameter rather than spliced
            ' into the SQL text.
            da.SelectCommand.Parameters.AddWithValue("@imagemId", lstItem.DataContext.ToString())
            da.Fill(ds, "ImgContainer")

            ' The image bytes are the only column of the first row. If an id has no row, Rows(0)
            ' throws and the Catch shows the message.
            Dim Dados As Byte() = CType(ds.Tables(0).Rows(0)(0), Byte())
            Dim ms As New System.IO.MemoryStream()
            ms.Write(Dados, 0, Dados.Length)
            ' Write leaves the position at the end, so the stream is rewound before BitmapImage
            ' decodes from StreamSource.
            ms.Seek(0, SeekOrigin.Begin)

            Dim bmp As New BitmapImage()
            bmp.BeginInit()
            bmp.StreamSource = ms
            bmp.EndInit()

            ' Width and Height are in device-independent units, not pixels. Both sides must be under
            ' the limits to keep the natural size: 800 x 300 is scaled uniformly because 800 is not
            ' under 390.
            If bmp.Width < 390 And bmp.Height < 340 Then
                imgDados.Stretch = Media.Stretch.None
                imgDados.VerticalAlignment = VerticalAlignment.Center
                imgDados.HorizontalAlignment = HorizontalAlignment.Center
                imgDados.Source = bmp
            Else
                imgDados.Stretch = Media.Stretch.Uniform
                imgDados.VerticalAlignment = VerticalAlignment.Center
                imgDados.HorizontalAlignment = HorizontalAlignment.Center
                imgDados.Source = bmp
            End If

        Catch ex As Exception
            MessageBox.Show(" Erro : " + ex.Message)
        Finally
            con.Close()
        End Try
    End Sub

    Private Sub btnSair_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

End Class
