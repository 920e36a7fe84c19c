Imports System.Data.SqlClient

Namespace Automation

    ''' <summary>A letter the user keeps in one of his personal archive folders (table MYBAY).</summary>
    <Serializable()>
    Public Class Input_PersArchive

        Public Property SHAKH_COD As Long
        Public Property SHOM_SABT As String
        Public Property Girande As Integer
        Public Property SerialNo As Integer

        ''' <summary>Files the letter in the folder for the current user, dated today.</summary>
        Public Sub Insert(ByVal Conn As SqlConnection, ByVal trn As SqlTransaction)
            Using cmd As New SqlCommand("INSERT INTO MYBAY (SHAKH_COD, SHOM_SABT, SABT_DATE, User_Code, Girande, SerialNo) VALUES (@SHAKH_COD, @SHOM_SABT, @SABT_DATE, @User_Code, @Girande, @SerialNo)", Conn, trn)
                cmd.Parameters.AddWithValue("@SHAKH_COD", SHAKH_COD)
                cmd.Parameters.AddWithValue("@SHOM_SABT", SHOM_SABT.Trim())
                cmd.Parameters.AddWithValue("@SABT_DATE", UserSession.FCurrentDate)
                cmd.Parameters.AddWithValue("@User_Code", GlUtils.Cnv2Int(UserInfo.Code))
                cmd.Parameters.AddWithValue("@Girande", Girande)
                cmd.Parameters.AddWithValue("@SerialNo", SerialNo)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
