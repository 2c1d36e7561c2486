''' <summary>
''' Values are passed to ADOX unchanged, so each must equal the matching ADOX constant.
''' </summary>
Public Enum ColumnAttributes As Integer
    Fixed = 1
    AllowNull = 2
End Enum

Public Enum IndexAllowNulls As Integer
    NullsAllow = 0
    DisallowNull = 1
    NullsIgnores = 2
    NullsIgnoresAny = 4
End Enum

Public Enum KeyTypes As Integer
    Primary = 1
    Foreing = 2
    Unique = 3
End Enum

' Int1 is a 32-bit integer (adInteger), since auto-numbered columns need one.
Public Enum DataTypes As Integer
    Int1 = 3
    DateTime = 7
    Bit = 11
    VarChar = 202
End Enum
