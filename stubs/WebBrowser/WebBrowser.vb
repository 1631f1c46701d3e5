' Stand-in for the WebBrowser control of Windows Forms (Internet Explorer engine, absent under Mono): keeps DocumentText, raises DocumentCompleted, shows the page as an image made by wkhtmltoimage and offers the print preview of it.
Imports System.Drawing.Printing
Imports System.IO

Namespace Global.System.Windows.Forms

    Public Class WebBrowser
        Inherits Panel

        Public Event DocumentCompleted As WebBrowserDocumentCompletedEventHandler

        Private sDocumentText As String = ""
        Private bDaDisegnare As Boolean = False
        Private WithEvents picPagina As New PictureBox
        Private WithEvents docStampa As New PrintDocument
        Private iPixelStampati As Integer

        Public Sub New()
            AutoScroll = True
            BackColor = Color.White
            BorderStyle = BorderStyle.Fixed3D
            picPagina.SizeMode = PictureBoxSizeMode.AutoSize
            Controls.Add(picPagina)
        End Sub

        ''' <summary>
        ''' The HTML of the page. The image is made at once when the control is on screen, else when it
        ''' is first shown.
        ''' </summary>
        Public Property DocumentText() As String
            Get
                Return sDocumentText
            End Get
            Set(ByVal value As String)
                sDocumentText = value & ""
                bDaDisegnare = True
                If IsHandleCreated AndAlso Visible Then DisegnaPagina()
                RaiseEvent DocumentCompleted(Me, New WebBrowserDocumentCompletedEventArgs(New Uri("about:blank")))
            End Set
        End Property

        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            MyBase.OnVisibleChanged(e)
            If bDaDisegnare AndAlso Visible AndAlso IsHandleCreated Then DisegnaPagina()
        End Sub

        Private Sub DisegnaPagina()
            bDaDisegnare = False
            Dim vecchia As Image = picPagina.Image
            picPagina.Image = CreaImmagine(sDocumentText, Math.Max(ClientSize.Width - SystemInformation.VerticalScrollBarWidth, 200))
            If vecchia IsNot Nothing Then vecchia.Dispose()
            AutoScrollPosition = New Point(0, 0)
        End Sub

        ''' <summary>
        ''' Renders the HTML with wkhtmltoimage at the given width and returns the whole page as one
        ''' bitmap; Nothing for an empty page.
        ''' </summary>
        Private Shared Function CreaImmagine(ByVal sHtml As String, ByVal iLarghezza As Integer) As Bitmap
            If sHtml = "" Then Return Nothing
            Dim sBase As String = Path.Combine(Path.GetTempPath(), "wb" & Guid.NewGuid().ToString("N"))
            Try
                File.WriteAllText(sBase & ".htm", sHtml, Global.System.Text.Encoding.UTF8)
                Dim psi As New ProcessStartInfo("wkhtmltoimage", "-q --encoding utf-8 --width " & iLarghezza & " -f png """ & sBase & ".htm"" """ & sBase & ".png""")
                psi.UseShellExecute = False
                psi.CreateNoWindow = True
                Using p As Process = Process.Start(psi)
                    p.WaitForExit(120000)
                End Using
                If Not File.Exists(sBase & ".png") Then Throw New IOException("wkhtmltoimage non ha prodotto l'immagine della pagina")
                Using img As Image = Image.FromFile(sBase & ".png")
                    Return New Bitmap(img)
                End Using
            Finally
                If File.Exists(sBase & ".htm") Then File.Delete(sBase & ".htm")
                If File.Exists(sBase & ".png") Then File.Delete(sBase & ".png")
            End Try
        End Function

        ''' <summary>
        ''' Print preview of the page: the image is scaled to the printable width of an A4 sheet and cut
        ''' into sheets, shown one under the other; Stampa sends them to the printer.
        ''' </summary>
        Public Sub ShowPrintPreviewDialog()
            If bDaDisegnare OrElse picPagina.Image Is Nothing Then DisegnaPagina()
            Dim frmAnteprima As New Form
            Dim pnlFogli As New FlowLayoutPanel
            Dim barra As New ToolStrip
            frmAnteprima.Name = "AnteprimaDiStampa"
            frmAnteprima.Text = "Anteprima di stampa"
            frmAnteprima.Size = New Size(900, 720)
            frmAnteprima.StartPosition = FormStartPosition.CenterParent
            pnlFogli.Dock = DockStyle.Fill
            pnlFogli.AutoScroll = True
            pnlFogli.FlowDirection = FlowDirection.TopDown
            pnlFogli.WrapContents = False
            pnlFogli.BackColor = Color.Gray
            barra.Items.Add("Stampa", Nothing, AddressOf cmdStampaFogli_Click)
            barra.Items.Add("Chiudi", Nothing, Sub() frmAnteprima.Close())
            ' One A4 sheet in hundredths of an inch with one-inch margins, the units of PrintDocument.
            iPixelStampati = 0
            Dim bAltriFogli As Boolean = picPagina.Image IsNot Nothing
            While bAltriFogli
                Dim bmpFoglio As New Bitmap(827, 1169)
                Using g As Graphics = Graphics.FromImage(bmpFoglio)
                    g.Clear(Color.White)
                    bAltriFogli = DisegnaFoglio(g, New Rectangle(100, 100, 627, 969))
                End Using
                pnlFogli.Controls.Add(New PictureBox With {.Image = bmpFoglio, .Size = bmpFoglio.Size, .Margin = New Padding(20)})
            End While
            frmAnteprima.Controls.Add(pnlFogli)
            frmAnteprima.Controls.Add(barra)
            frmAnteprima.ShowDialog(FindForm())
            frmAnteprima.Dispose()
        End Sub

        Private Sub cmdStampaFogli_Click(ByVal sender As Object, ByVal e As EventArgs)
            Try
                docStampa.Print()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        Private Sub docStampa_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles docStampa.BeginPrint
            iPixelStampati = 0
        End Sub

        Private Sub docStampa_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles docStampa.PrintPage
            e.HasMorePages = DisegnaFoglio(e.Graphics, e.MarginBounds)
        End Sub

        ''' <summary>
        ''' Draws the next slice of the page image into the margins of one sheet; True while some is left.
        ''' </summary>
        Private Function DisegnaFoglio(ByVal g As Graphics, ByVal rMargini As Rectangle) As Boolean
            Dim img As Image = picPagina.Image
            If img Is Nothing Then Return False
            Dim dScala As Double = rMargini.Width / img.Width
            Dim iAltezza As Integer = Math.Min(CInt(rMargini.Height / dScala), img.Height - iPixelStampati)
            g.DrawImage(img, New Rectangle(rMargini.Left, rMargini.Top, rMargini.Width, CInt(iAltezza * dScala)),
                        New Rectangle(0, iPixelStampati, img.Width, iAltezza), GraphicsUnit.Pixel)
            iPixelStampati += iAltezza
            Return iPixelStampati < img.Height
        End Function

    End Class

End Namespace
