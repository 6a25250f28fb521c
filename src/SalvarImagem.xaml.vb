' Window that lets the user pick an image file, previews it and stores it in the Imagens table.
' btnProcurar_Click puts the chosen path in txtArquivo, shows its file name in lblmsg and loads a
' preview. btnSalvar_Click later reads the file named in txtArquivo as bytes and inserts them,
' with the file name from NomeArquivo, through a parameterized INSERT.
Imports System.Data.SqlClient
Imports System.IO
Imports System
Imports System.Data
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32


Partial Public Class SalvarImagem


    Private Sub btnProcurar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Clearing the label and preview first means a cancelled or failed pick leaves nothing of
        ' the previous file on screen.
        lblmsg.Content = ""
        imgArquivo.Source = Nothing
        Dim dlgArquivo As New OpenFileDialog
        Try
            With dlgArquivo
                .Title = "Selecione um Arquivo"
                .InitialDirectory = ""
                .Filter = "Image Files (*.gif,*.jpg,*.jpeg,*.bmp,*.png)|*.gif;*.jpg;*.jpeg;*.bmp;*.png"
                .FilterIndex = 1
            End With

            dlgArquivo.ShowDialog()
            ' After a cancel FileName is empty, so New Uri below throws and the Catch shows the
            ' no-file message.
            txtArquivo.Text = dlgArquivo.FileName
            lblmsg.Content = NomeArquivo(txtArquivo.Text.Trim())

            Dim bmp As New BitmapImage(New Uri(txtArquivo.Text.Trim()))
            ' Preview limits are 484 by 268 units. A 500 x 200 image is scaled uniformly because
            ' 500 is not under 484.
            If bmp.Width < 484 And bmp.Height < 268 Then
                imgArquivo.Stretch = Media.Stretch.None
                imgArquivo.VerticalAlignment = VerticalAlignment.Center
                imgArquivo.HorizontalAlignment = HorizontalAlignment.Center
                imgArquivo.Source = bmp
            Else
                imgArquivo.Stretch = Media.Stretch.Uniform
                imgArquivo.VerticalAlignment = VerticalAlignment.Center
                imgArquivo.HorizontalAlignment = HorizontalAlignment.Center
                imgArquivo.Source = bmp
            End If


        Catch ex As Exception
            lblmsg.Content = "Você não selecionou nenhum arquivo Imagem..."
        End Try


    End Sub

    Private Function NomeArquivo(ByVal Pth As String) As String
        Dim I As Integer = Pth.LastIndexOf("\")
        Return Pth.Substring(I + 1)
    End Function

    Private Sub btnSalvar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        '#### SALVAR A IMAGEM NO BANCO DE DADOS
        Try
            lblmsg.Content = ""
            Dim fsImagem As New FileStream(txtArquivo.Text, FileMode.Open, FileAccess.Read)
            Dim inSimagem As New StreamReader(fsImagem)
            ' An upper bound of Length - 1 gives exactly Length elements, so a 1,024-byte file
            ' fills indices 0 to 1,023.
            Dim Dados As Byte() = New Byte(CInt(fsImagem.Length - 1)) {}
            fsImagem.Read(Dados, 0, CInt(fsImagem.Length))

            '#### INSERIR O ARQUIVO NO BANCO DE DADOS
            Dim connString As String = "Data Source=.\SQLEXPRESS;Initial Catalog=Cadastro;Integrated Security=True"
            Dim con As New SqlConnection(connString)
            Dim sql As String = "INSERT INTO Imagens (imagemNome, Imagem) VALUES(@ImagemNome, @Imagem)"
            Dim cmd As New SqlCommand(sql, con)


            cmd.Parameters.Add("@ImagemNome", SqlDbType.Text).Value = NomeArquivo(txtArquivo.Text.Trim())
            ' The parameter size is set to the file length so the whole byte array is sent.
            cmd.Parameters.Add("@Imagem", SqlDbType.Binary, CInt(fsImagem.Length)).Value = Dados
            ' Closing the reader also closes the FileStream under it; the bytes are already in
            ' Dados by this point.
            inSimagem.Close()

            con.Open()
            ' The inner Finally closes the connection even when the insert fails, and the outer
            ' Catch then shows the error text in lblmsg.
            Try
                cmd.ExecuteNonQuery()
            Finally
                con.Close()
            End Try

            lblmsg.Content = " O arquivo   " + NomeArquivo(txtArquivo.Text.Trim()) + "  foi armazenado com sucesso...."

        Catch ex As Exception
            lblmsg.Content = ex.Message
        End Try

    End Sub

    Private Sub btnSair_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

End Class
