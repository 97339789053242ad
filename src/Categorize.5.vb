Imports SolleVo.Objects
Imports SolleVo.Utilities
Imports SolleVo.Constants
Imports System.Data.SqlClient

Partial Public Class Categorize

    ''' <summary>
    ''' The D suffix keeps full Decimal precision; Friend limits access to this assembly.
    ''' </summary>
    Friend Const cnMax_Density As Decimal = 13.121433900820895732978900524D

End Class
