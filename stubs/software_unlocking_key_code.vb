' Stand-in for the licensing library outside this program that supplies software_unlocking_key_code.
' It is an empty type: it holds no key and unlocks nothing.
Public Class software_unlocking_key_code
End Class
