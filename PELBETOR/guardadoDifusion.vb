' Saves the results of a diffusion analysis for one project into four tables: parameters, fitted
' lines, diffusion coefficients and Einstein size estimates. Every function passes
' LegacyProjectStore.ActiveSave.InsertDiffusion a table name, an array of column names and an
' array of values matched by position, with id_proyecto first. That first column is what the
' project-table readers in solicitudesparalagestionDatos filter on when these rows are loaded
' back. Each function returns True once the call comes back, so any failure reaches the caller
' only as an exception.
Imports System.Data.SQLite
Module guardadoDifusion

    Public Function insetar_Difusion_parametros(ByVal idProyecto As Integer, ByVal Secuencia As String, ByVal Forma_gradiente As String,
                                               ByVal idPatron As Integer, ByVal Temperatuar As Double, ByVal id_viscosidad As Integer,
                                               ByVal Viscosidad_dinamica As Double, ByVal Secuencia_pulsos As String) As Boolean
        ' The column and value arrays must keep the same length and order. The parameter
        ' Temperatuar is written to the column Temperatura.
        LegacyProjectStore.ActiveSave.InsertDiffusion("Difusion_parametros",
                                  {"id_proyecto", "Secuencia", "Forma_gradiente", "id_patron", "Temperatura", "id_viscosidad", "Viscosidad_dinamica", "Secuencia_pulsos"},
                                  {idProyecto, Secuencia, Forma_gradiente, idPatron, Temperatuar, id_viscosidad, Viscosidad_dinamica, Secuencia_pulsos})
        ' The True result carries no information from the store.
        Return True
    End Function

    Public Function insetar_Difusion_rectas(ByVal idProyecto As Integer, ByVal Recta As String, ByVal Pendiente As Double, ByVal Regresion As Double,
                                           ByVal Nucleo As String, ByVal Delta_m As String, ByVal Delta_May As String, ByVal D1 As String, ByVal Delta_BPP As String,
                                           ByVal Bruker As String) As Boolean
        ' Recta, Nucleo and the timing values Delta_m, Delta_May, D1 and Delta_BPP are stored as
        ' text. Only Pendiente and Regresion are stored as numbers.
        LegacyProjectStore.ActiveSave.InsertDiffusion("Difusion_rectas",
                                      {"id_proyecto", "Recta", "Pendiente", "Regresion", "Nucleo", "Delta_m", "Delta_May", "D1", "Delta_BPP", "Bruker"},
                                      {idProyecto, Recta, Pendiente, Regresion, Nucleo, Delta_m, Delta_May, D1, Delta_BPP, Bruker})
        Return True
    End Function

    Public Function insetar_Difusion_difusion(ByVal idProyecto As Integer, ByVal Recta As String, ByVal Factor_corrector As Double, ByVal Difusion As Double, ByVal Ffriccion As Double) As Boolean
        ' The parameter Factor_corrector maps to the column Factor_correccion, so renaming either
        ' side means changing this array.
        LegacyProjectStore.ActiveSave.InsertDiffusion("Difusion_difusion",
                                      {"id_proyecto", "Recta", "Factor_correccion", "Difusion", "Ffriccion"},
                                      {idProyecto, Recta, Factor_corrector, Difusion, Ffriccion})
        Return True
    End Function

    Public Function insetar_Difusion_tamaño_einstein(ByVal idProyecto As Integer, ByVal Recta As String, ByVal Ro_esfera As Double, ByVal Ro_cilindro As Double, ByVal P As Double, ByVal a_cilindro As Double, ByVal b_cilindro As Double, ByVal Ro_elipsoido As Double, ByVal Q As Double, ByVal a_elipsoide As Double, ByVal b_elipsoide As Double) As Boolean
        ' Ro_elipsoido maps to the column Ro_elipsoide. The sphere, cylinder and ellipsoid values
        ' sit in eleven positions that must line up one to one.
        LegacyProjectStore.ActiveSave.InsertDiffusion("Difusion_tamaño_einstein",
                                      {"id_proyecto", "Recta", "Ro_esfera", "Ro_cilindro", "P", "a_cilindro", "b_cilindro", "Ro_elipsoide", "Q", "a_elipsoide", "b_elipsoide"},
                                      {idProyecto, Recta, Ro_esfera, Ro_cilindro, P, a_cilindro, b_cilindro, Ro_elipsoido, Q, a_elipsoide, b_elipsoide})
        Return True

    End Function


End Module
