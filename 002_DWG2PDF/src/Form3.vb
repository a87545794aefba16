' Help window of the "?" button beside the virtual-printer options: how to set the output folder
' of the PDF printer, which the conversion reads before it plots.
Public Class Form3
    Inherits Form

    Public Sub New()
        Text = "虚拟打印机PDF输出位置"
        ClientSize = New Size(480, 240)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Dim ok As New Button With {.Text = "确定", .Dock = DockStyle.Bottom}
        AddHandler ok.Click, Sub() Close()
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(10), .Text =
"本工具从虚拟打印机的设置中读取PDF输出位置，转换前请在打印机设置中设置自动保存：

1. PDFCreator：在""选项 - 自动保存""中启用自动保存，保存位置设为""我的文档\PDFCreator""。
2. pdfFactory：在打印机首选项中启用自动保存，并指定保存文件夹。
3. Adobe PDF：在打印机首选项中把""Adobe PDF 输出文件夹""设为一个固定文件夹，不要选择""提示输入文件名""。

设置后请重新启动CAD。转换开始前，该文件夹中已有的PDF文件会被删除（会先询问）。"})
        Controls.Add(ok)
    End Sub
End Class
