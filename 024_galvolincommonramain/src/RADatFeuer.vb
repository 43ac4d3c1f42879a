''' <summary>Names of parameter numbers of RARuntime.RADat(n).</summary>
Public Enum RADatFeuer As Integer
    ''' <summary>Switches of the temporary and protocol folders; "TFS42945X" files the address protocol by year (\prot\YYYY).</summary>
    gseForcedTmpDir = 700
End Enum
