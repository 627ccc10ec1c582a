Imports System.IO

''' <summary>
''' The old About window's names, still constructed by the audits; the About window superseded
''' both.
''' </summary>
Public Class sobreNosotros
    Inherits LegacyAboutWindow
End Class

Public Class sobrePELBETOR
    Inherits LegacyAboutWindow
End Class

''' <summary>
''' The catalogue manager's comparison page: a historical empty placeholder with no Load contract.
''' </summary>
Public Class _Comparación
    Inherits StudioForm
End Class

''' <summary>
''' The trial dialog of the licence path (InicioMNR). It offers no way to accept, so closing it
''' never answers OK and no trial starts.
''' </summary>
Public Class frPrueba
    Inherits Form
End Class

''' <summary>The network date of the licence path (InicioMNR), which only creates it.</summary>
Public Class internetDate
End Class

Namespace PolymerTools
    ''' <summary>
    ''' Opens the separate local polymer workbench where it is installed beside the program; this
    ''' edition does not include it, and the caller shows the reason.
    ''' </summary>
    Public NotInheritable Class PolymerWorkbenchLauncher
        Public Shared Sub Open(spanish As Boolean)
            Dim program = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PolymerTools", "PolymerWorkbench.exe")
            If Not File.Exists(program) Then
                Throw New FileNotFoundException(If(spanish, "Esta edición no incluye la herramienta local de polímeros.", "This edition does not include the local polymer workbench."), program)
            End If
            Process.Start(program, If(spanish, "es", "en"))
        End Sub
    End Class
End Namespace
