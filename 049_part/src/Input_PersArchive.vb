Imports System.Data.SqlClient

Namespace Automation

    ''' <summary>A letter the user keeps in one of his personal archive folders (table MYBAY).</summary>
    <Serializable()>
    Public Class Input_PersArchive

        ''' <summary>
        ''' SHAKH_COD is the folder that holds the letter. Delete and ChangeBranch find a MYBAY row
        ''' by this folder code, SHOM_SABT, Girande, SerialNo and the session user's code.
        ''' </summary>
        Public Property SHAKH_COD As Long
        Public Property SHOM_SABT As String
        Public Property Girande As Integer
        Public Property SerialNo As Integer

        ''' <summary>Files the letter in the folder for the current user, dated today.</summary>
        Public Sub Insert(ByVal Conn As SqlConnection, ByVal trn As SqlTransaction)
            ' Runs on the caller's connection and transaction, so the row commits or rolls back
            ' with the rest of trn. Conn must already be open.
            Using cmd As New SqlCommand("INSERT INTO MYBAY (SHAKH_COD, SHOM_SABT, SABT_DATE, User_Code, Girande, SerialNo) VALUES (@SHAKH_COD, @SHOM_SABT, @SABT_DATE, @User_Code, @Girande, @SerialNo)", Conn, trn)
                cmd.Parameters.AddWithValue("@SHAKH_COD", SHAKH_COD)
                ' The value is trimmed here, and Delete and ChangeBranch trim the column in SQL. A
                ' number stored with padding still matches later.
                cmd.Parameters.AddWithValue("@SHOM_SABT", SHOM_SABT.Trim())
                ' The filing date comes from UserSession.FCurrentDate, not from the database
                ' clock.
                cmd.Parameters.AddWithValue("@SABT_DATE", UserSession.FCurrentDate)
                ' The row belongs to the logged-in user. Delete and ChangeBranch filter on the
                ' same converted UserInfo.Code, so a user only reaches his own rows.
                cmd.Parameters.AddWithValue("@User_Code", GlUtils.Cnv2Int(UserInfo.Code))
                cmd.Parameters.AddWithValue("@Girande", Girande)
                cmd.Parameters.AddWithValue("@SerialNo", SerialNo)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>Takes the letter out of the user's folder.</summary>
        Public Shared Sub Delete(ByVal ShomSabt As String, ByVal Girande As String, ByVal SerialNo As String, ByVal ShakhCod As Integer, ByVal Conn As SqlConnection)
            ' No transaction is used: the command runs straight on Conn, which the caller must
            ' have opened. Girande and SerialNo arrive as strings and are converted in AddKey.
            Using cmd As New SqlCommand("DELETE FROM MYBAY WHERE ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT AND Girande = @Girande AND SerialNo = @SerialNo AND SHAKH_COD = @SHAKH_COD AND User_Code = @User_Code", Conn)
                AddKey(cmd, ShomSabt, Girande, SerialNo, ShakhCod)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>Moves the letter from one of the user's folders to another.</summary>
        Public Shared Sub ChangeBranch(ByVal NewShakhCod As Integer, ByVal ShomSabt As String, ByVal Girande As String, ByVal SerialNo As String, ByVal ShakhCod As Integer, ByVal Conn As SqlConnection)
            ' Only the folder code changes, and the WHERE still matches the old folder. If no row
            ' matches, ExecuteNonQuery affects nothing and no error is raised.
            Using cmd As New SqlCommand("UPDATE MYBAY SET SHAKH_COD = @NewShakhCod WHERE ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT AND Girande = @Girande AND SerialNo = @SerialNo AND SHAKH_COD = @SHAKH_COD AND User_Code = @User_Code", Conn)
                cmd.Parameters.AddWithValue("@NewShakhCod", NewShakhCod)
                AddKey(cmd, ShomSabt, Girande, SerialNo, ShakhCod)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Builds the key shared by Delete and ChangeBranch. The trimmed parameter matches the
        ''' ltrim(rtrim()) column, so " 123 " finds the row of "123". The user code is always taken
        ''' from the session, never from the caller.
        ''' </summary>
        Private Shared Sub AddKey(ByVal cmd As SqlCommand, ByVal ShomSabt As String, ByVal Girande As String, ByVal SerialNo As String, ByVal ShakhCod As Integer)
            cmd.Parameters.AddWithValue("@SHOM_SABT", ShomSabt.Trim())
            cmd.Parameters.AddWithValue("@Girande", GlUtils.Cnv2Int(Girande))
            cmd.Parameters.AddWithValue("@SerialNo", GlUtils.Cnv2Int(SerialNo))
            cmd.Parameters.AddWithValue("@SHAKH_COD", ShakhCod)
            cmd.Parameters.AddWithValue("@User_Code", GlUtils.Cnv2Int(UserInfo.Code))
        End Sub

    End Class

End Namespace
