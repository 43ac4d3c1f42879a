' Adds the entity to its set and saves the context only when count is a multiple of batchSize,
' returning the context.
Imports System.Data.Entity
Imports Selvolio.Data.Entity.Legacy

Namespace Foko.IO.Db
Module DataContextExtensions

    Public Function BulkInsert(Of T As Class)(context As SelvoLioContext, entity As T, count As Integer, batchSize As Integer) As DbContext
        context.Set(Of T)().Add(entity)
        If count Mod batchSize = 0 Then
            context.SaveChanges()
        End If
        Return context
    End Function
End Module
End Namespace
