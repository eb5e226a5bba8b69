Option Strict On
Imports System.Web.UI.Page

Public Class frmCompanyLogo
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_GetData()
    End Sub

    Private Sub fp_GetData()
        Dim lvs_SQL As String
        lvs_SQL = "SELECT CompanyLogo FROM Company;"
        Try
            Dim lvdt_Company As DataTable
            lvdt_Company = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lvs_SQL, 0, 0, 100, True)
            Dim lvay_Photo As Byte()
            Dim lvi_Photo As Drawing.Image
            Dim lvm_Map As IO.MemoryStream
            If Not lvdt_Company Is Nothing AndAlso lvdt_Company.Rows.Count > 0 AndAlso Not IsDBNull(lvdt_Company.Rows(0)("CompanyLogo")) Then
                lvay_Photo = CType(lvdt_Company.Rows(0)("CompanyLogo"), Byte())
                lvm_Map = New IO.MemoryStream(lvay_Photo)
                lvi_Photo = Drawing.Image.FromStream(lvm_Map)
                Dim lvi_Small As Drawing.Image = ff_ShrinkLogoImage(lvi_Photo, 96, 96)
                lvi_Photo.Dispose()
                Dim lvm_Out As New IO.MemoryStream()
                lvi_Small.Save(lvm_Out, Drawing.Imaging.ImageFormat.Jpeg)
                lvi_Small.Dispose()
                lvay_Photo = lvm_Out.ToArray()
                lvm_Out.Close()

                Response.Buffer = True
                Response.ContentType = "Image/JPEG"
                Response.BinaryWrite(lvay_Photo)
                lvm_Map.Close()
            End If
        Catch e As Exception

        End Try

    End Sub
    Private Function ff_ShrinkLogoImage(ByVal pImgSource As System.Drawing.Image, _
                                        ByVal pImgWidth As Int32, ByVal pImgHeight As Int32) _
                                        As System.Drawing.Image
        ' Initialize variables.
        Dim lvi_DestHeight As Integer
        Dim lvi_DestWidth As Integer
        Dim lvi_DestX As Integer = 0
        Dim lvi_DestY As Integer = 0
        Dim lvi_SrcX As Integer = 0
        Dim lvi_SrcY As Integer = 0
        Dim lvi_SrcWidth As Integer
        Dim lvi_SrcHeight As Integer

        ' Create a new graphic from the image file.
        Dim lvb_imgSource As Drawing.Bitmap
        Dim lvg_Graphic As Drawing.Graphics
        Dim lvi_Return As Drawing.Image

        ' Retrieve the image width and height.
        lvi_SrcWidth = pImgSource.Width
        lvi_SrcHeight = pImgSource.Height

        ' Set the destination width and height.
        lvi_DestWidth = pImgWidth
        lvi_DestHeight = pImgHeight

        ' Create a new bitmap image.
        lvb_imgSource = New Drawing.Bitmap(pImgWidth, pImgHeight, Drawing.Imaging.PixelFormat.Format24bppRgb)

        ' Set the resolution of the new bitmap image.
        lvb_imgSource.SetResolution(pImgWidth, pImgHeight)

        ' Create and set the properties of the new graphic. The InterpolationMode
        ' property specifies the routine that calculates the output color value 
        ' of each pixel. The HighQualityBicubic mode specifies bicubic interpolation.
        ' This produces the highest quality transformed images.
        lvg_Graphic = Drawing.Graphics.FromImage(lvb_imgSource)

        lvg_Graphic.Clear(Drawing.Color.White)
        lvg_Graphic.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

        ' Draw the resized image.
        lvg_Graphic.DrawImage(pImgSource, _
            New Drawing.Rectangle(lvi_DestX, lvi_DestY, lvi_DestWidth, lvi_DestHeight), _
            New Drawing.Rectangle(lvi_SrcX, lvi_SrcY, lvi_SrcWidth, lvi_SrcHeight), _
            Drawing.GraphicsUnit.Pixel)

        ' Clean house.
        lvg_Graphic.Dispose()

        '=========================================================
        '  Return the resized image.
        '=========================================================
        lvi_Return = lvb_imgSource

        Return lvi_Return


    End Function
End Class
