' Serves the company logo stored in the Company table as the whole response of this page.
' Page_Load calls fp_GetData, which reads the first row's CompanyLogo bytes and builds and resizes
' an image from them. It then writes the stored bytes with a JPEG content type and ends the
' response. When there is no row or the logo is NULL, the method writes nothing and the page
' renders as usual.
Namespace RenneLin
Partial Public Class frmCompanyLogo
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_GetData()
    End Sub

    Private Sub fp_GetData()
        Dim strSQL As String
        strSQL = "SELECT CompanyLogo FROM Company;"
        Try
            Dim rsTemp As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), strSQL, 0, 0, 100, True)
            If (Not rsTemp Is Nothing AndAlso rsTemp.Rows.Count > 0 AndAlso Not IsDBNull(rsTemp.Rows(0).Item("CompanyLogo"))) Then
                Dim bImage As Byte() = CType(rsTemp.Rows(0).Item("CompanyLogo"), Byte())
                Dim oStream As New System.IO.MemoryStream(bImage)
                ' Image.FromStream throws on bytes that are not a readable image. The empty Catch
                ' absorbs this, so no image is sent.
                Dim oBitmap As System.Drawing.Image = System.Drawing.Image.FromStream(oStream)
                Dim oSource As System.Drawing.Image = oBitmap
                oBitmap = ff_ShrinkLogoImage(oSource, 96, 96)
                oSource.Dispose()
                oBitmap.Dispose()
                Response.Buffer = True
                Response.Clear()
                Response.ContentType = "Image/JPEG"
                Response.BinaryWrite(bImage)
                oStream.Close()
                ' Response.End raises a ThreadAbortException, which the runtime rethrows past the
                ' empty Catch, so the request stops here with only the image in the body.
                Response.End()
            End If
        Catch ex As Exception
            'Do Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Stretches the whole source onto a fixed canvas without keeping aspect ratio. For example, a
    ''' 200x100 logo drawn to 96x96 is scaled by 0.48 across and 0.96 down.
    ''' </summary>
    Private Function ff_ShrinkLogoImage(ByVal pImgSource As System.Drawing.Image, ByVal pImgWidth As Integer, ByVal pImgHeight As Integer) As System.Drawing.Image
        Dim intSourceImgWidth As Integer = pImgSource.Width
        Dim intSourceImgHeight As Integer = pImgSource.Height

        Dim intSourceImgXLoc As Integer = 0
        Dim intSourceImgYLoc As Integer = 0
        Dim intDestImgXLoc As Integer = 0
        Dim intDestImgYLoc As Integer = 0

        Dim intDestImgWidth As Integer = pImgWidth
        Dim intDestImgHeight As Integer = pImgHeight
        ' 24bpp RGB has no alpha, and the white clear below means transparent source areas come
        ' out white.
        Dim objBmpDestImg As System.Drawing.Bitmap = New System.Drawing.Bitmap(pImgWidth, pImgHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        objBmpDestImg.SetResolution(pImgWidth, pImgHeight)
        Dim objGraphicsDestImg As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(CType(objBmpDestImg, System.Drawing.Image))
        objGraphicsDestImg.Clear(System.Drawing.Color.White)
        objGraphicsDestImg.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        objGraphicsDestImg.DrawImage(pImgSource, New System.Drawing.Rectangle(intDestImgXLoc, intDestImgYLoc, intDestImgWidth, intDestImgHeight), New System.Drawing.Rectangle(intSourceImgXLoc, intSourceImgYLoc, intSourceImgWidth, intSourceImgHeight), System.Drawing.GraphicsUnit.Pixel)
        objGraphicsDestImg.Dispose()

        Return CType(objBmpDestImg, System.Drawing.Image)
    End Function

End Class

End Namespace
