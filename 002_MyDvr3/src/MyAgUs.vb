Imports MySql.Data.MySqlClient

Namespace MyAgUs

    ' The desk's (AgUs) global settings and those of the user's profile, kept in usuarios.syscnfuser
    ' under the clave "cnfdeskagus": oid_perfil 0 for the whole desk, the profile's oid for a profile.
    Public Class StdGBLAgUs

        Public Const ClaveDesk As String = "cnfdeskagus"

        Public xVldaEscritorio As Boolean = False
        Public xAdminAgUs As Boolean = False
        Public Gblperfil As StdGBLPerfil

        Friend oCnx As MyDVR

        ''' <summary>
        ''' Hands this instance to the profile helper, so both classes read through the same
        ''' connection and settings.
        ''' </summary>
        Public Sub New(ByVal pCnx As MyDVR)
            oCnx = pCnx
            Gblperfil = New StdGBLPerfil(Me)
        End Sub

        ''' <summary>
        ''' Reads the desk-wide row (oid_perfil 0) of the option "vldaescritorio"; the connection
        ''' must already be open.
        ''' </summary>
        Public Sub aLoadCnfDeskAgUsToDB()
            xVldaEscritorio = cVt.ToBool(aGetValue(0, "vldaescritorio"))
        End Sub

        ''' <summary>
        ''' Only rows with oid_user 0 are read, so a value belongs to the whole desk or to a
        ''' profile, never to one user.
        ''' </summary>
        Friend Function aGetValue(ByVal pOidPerfil As Long, ByVal pOpcion As String) As Object
            Using aCmd As New MySqlCommand("SELECT valor FROM usuarios.syscnfuser WHERE oid_perfil = @perfil AND oid_user = 0 AND clave = @clave AND opcion = @opcion", oCnx.ObjConeMySql)
                aCmd.Parameters.AddWithValue("@perfil", pOidPerfil)
                aCmd.Parameters.AddWithValue("@clave", ClaveDesk)
                aCmd.Parameters.AddWithValue("@opcion", pOpcion)
                ' ExecuteScalar gives Nothing when no row matches, so a missing option reads as
                ' "0".
                Return If(aCmd.ExecuteScalar(), "0")
            End Using
        End Function

    End Class

    Public Class StdGBLPerfil

        Private oGbl As StdGBLAgUs

        Public Sub New(ByVal pGbl As StdGBLAgUs)
            oGbl = pGbl
        End Sub

        ''' <summary>
        ''' Writes the profile's "adminagus" option into the shared StdGBLAgUs's xAdminAgUs, not
        ''' into this object.
        ''' </summary>
        Public Sub aLoadGblPerfilToAgUs(ByVal pOidPerfil As Long)
            oGbl.xAdminAgUs = cVt.ToBool(oGbl.aGetValue(pOidPerfil, "adminagus"))
        End Sub

    End Class

End Namespace
