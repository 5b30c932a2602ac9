' Declares an empty class that imports the data access namespace.
Imports AAUP_DataAccess
Public Class BLPunkBusterKicks
End Class
