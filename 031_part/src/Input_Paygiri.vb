Imports System.Data.SqlClient

Namespace Automation

    ''' <summary>A follow-up date a user set on a copy of a letter he referred (table PaygiriInput).</summary>
    <Serializable()>
    Public Class Input_Paygiri

        ''' <summary>The user who set the follow-up.</summary>
        Public Property CODE As Integer
        ''' <summary>The receiver of the referral.</summary>
        Public Property ToUser As Integer
        Public Property TarPaygir As String
        Public Property Visited As Boolean
        Public Property ShomSabt As String
        Public Property Girande As Integer
        Public Property SerialNo As Integer

        Public Sub New(ByVal Inp As Input)
            ShomSabt = Inp.SHOM_SABT
            Girande = Inp.GIRANDE
            SerialNo = Inp.SerialNo
        End Sub

        ''' <summary>Writes the date and the visited mark of this follow-up.</summary>
        Public Sub Update(ByVal Conn As SqlConnection, ByVal trn As SqlTransaction)
            Using cmd As New SqlCommand("UPDATE PaygiriInput SET TarPaygir = @TarPaygir, Visited = @Visited WHERE Code = @Code AND ltrim(rtrim(ShomSabt)) = @ShomSabt AND Girande = @Girande AND SerialNo = @SerialNo", Conn, trn)
                cmd.Parameters.AddWithValue("@TarPaygir", TarPaygir)
                cmd.Parameters.AddWithValue("@Visited", Visited)
                AddKey(cmd, CODE, ShomSabt, Girande, SerialNo)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Shared Sub Delete(ByVal Code As Integer, ByVal ShomSabt As String, ByVal Girande As Integer, ByVal SerialNo As Integer, ByVal ConnStr As String)
            Using conn As New SqlConnection(ConnStr)
                Using cmd As New SqlCommand("DELETE FROM PaygiriInput WHERE Code = @Code AND ltrim(rtrim(ShomSabt)) = @ShomSabt AND Girande = @Girande AND SerialNo = @SerialNo", conn)
                    AddKey(cmd, Code, ShomSabt, Girande, SerialNo)
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        Private Shared Sub AddKey(ByVal cmd As SqlCommand, ByVal Code As Integer, ByVal ShomSabt As String, ByVal Girande As Integer, ByVal SerialNo As Integer)
            cmd.Parameters.AddWithValue("@Code", Code)
            cmd.Parameters.AddWithValue("@ShomSabt", ShomSabt.Trim())
            cmd.Parameters.AddWithValue("@Girande", Girande)
            cmd.Parameters.AddWithValue("@SerialNo", SerialNo)
        End Sub

    End Class

    ''' <summary>Kinds of rows in a letter's history.</summary>
    Public Class TypeEnum

        ''' <summary>The TYPE of a SharhErjaInput row (1 register, 2 referral, 3 archive and 5 note are written elsewhere).</summary>
        Public Enum SharheErjaType As Byte
            Peygiri = 4
        End Enum

    End Class

End Namespace
