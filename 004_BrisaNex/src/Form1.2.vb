Imports IO = System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    

    Public Function MakeUSDate(ByVal DateIn As Date) As String
        ' Month comes first, and single-digit months and days are not zero-padded.
        Dim USDate As String = DateIn.Month & "/" & DateIn.Day & "/" & DateIn.Year
        Return USDate
    End Function

    

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        refreshinfo(False)
      
    End Sub

End Class
