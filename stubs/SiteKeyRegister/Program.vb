' Stand-in of the licensing vendor's site-key registration program: says it registers no key and fails.
Module Program
    Function Main() As Integer
        Console.WriteLine("Site key registration stand-in: no key is registered.")
        Return 1
    End Function
End Module
