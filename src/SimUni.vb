''' <summary>
''' How an analysis type treats a global setting, as ModelData.Reset stores it in Validities. Each
''' value is the VALID level ValidityGlobal hands back: Complex settings must be given (REQD),
''' Yes ones are used (USEFUL), No ones are ignored and NotApplicable ones are not allowed.
''' </summary>
Friend NotInheritable Class SimUni
    Public Enum SimType
        No = VALID.IGNORED
        Yes = VALID.USEFUL
        NotApplicable = VALID.NOTALLOWED
        Complex = VALID.REQD
    End Enum
End Class
