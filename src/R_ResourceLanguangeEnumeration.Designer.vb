Public Class R_ResourceLanguangeEnumeration

End Class
