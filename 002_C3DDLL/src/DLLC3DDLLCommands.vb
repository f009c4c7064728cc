Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Runtime

Namespace C3DDLL
    ''' <summary>
    ''' The plug-in's commands: each opens its report dialog on the active drawing.
    ''' </summary>
    Public Class DLLC3DDLLCommands
        ' The Civil 3D application, document and database the dialogs read; they clear them on closing.
        Public Shared g_oCivilApp As AeccApplication
        Public Shared g_oAeccDoc As AeccDocument
        Public Shared g_oAeccDb As AeccDatabase

        <CommandMethod("RelAlinhamentoHorizontal")> _
        Public Sub RelAlinhamentoHorizontal()
            MostraRelatorio(New frmAlinhamentoHorizontal())
        End Sub

        <CommandMethod("RelAlinhamentoHorizontalComplementar")> _
        Public Sub RelAlinhamentoHorizontalComplementar()
            MostraRelatorio(New frmAlinhamentoHorizontalComplementar())
        End Sub

        <CommandMethod("RelHorizontalPorEstaca")> _
        Public Sub RelHorizontalPorEstaca()
            MostraRelatorio(New frmHorizontalporEstaca())
        End Sub

        Private Shared Sub MostraRelatorio(ByVal oForm As Form)
            Try
                Dim oAcadApp As AcadApplication = Application.AcadApplication
                g_oCivilApp = oAcadApp.GetInterfaceObject("AeccXUiLand.AeccApplication.13.3")
                g_oAeccDoc = g_oCivilApp.ActiveDocument
                g_oAeccDb = g_oAeccDoc.Database
                Application.ShowModalDialog(oForm)
            Catch ex As ObjectDisposedException
                ' A dialog that closes itself in Load (no protection key) is gone before it shows.
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Sub
    End Class
End Namespace
