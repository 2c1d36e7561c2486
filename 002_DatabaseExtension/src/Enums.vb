''' <summary>
''' Values are passed to ADOX unchanged, so each must equal the matching ADOX constant.
''' </summary>
Public Enum ColumnAttributes As Integer
    Fixed = 1
    Nullable = 2
End Enum

Public Enum IndexAllowNulls As Integer
    NullsAllow = 0
    NullsDisallow = 1
    NullsIgnores = 2
    NullsIgnoresAny = 3
End Enum

Public Enum KeyTypes As Integer
    PrimaryKey = 1
    Foreing = 2
    Unique = 3
End Enum
