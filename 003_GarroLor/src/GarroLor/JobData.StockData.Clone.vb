' Gives StockData a shallow copy through MemberwiseClone, cast back to StockData.
Namespace GarroLor
Partial Public Class JobData
    Partial Public Class StockData
        Public Function Clone() As StockData
            ' Reference-type fields stay shared between the copy and the original.
            Return DirectCast(MemberwiseClone(), StockData)
        End Function
    End Class
End Class
End Namespace
