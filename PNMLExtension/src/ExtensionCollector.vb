' Loads every .dll in the folder as an assembly and creates one instance of each public,
' non-abstract subclass of Extension that it exports. The constructor hooks AssemblyResolve so
' that dependencies of those assemblies are found as simple-name .dll files in the same folder.
' Non-.NET images, type lists that fail and failed constructions are skipped.
Namespace PNMLExtension
''' <summary>
''' Find all Extensions in a given folder.
''' </summary>
''' <remarks>
''' 0.00 - Should be thread safe.
''' </remarks>
Public Class ExtensionCollector
private _directory as String

Public Sub New(dir as string)
    _directory = dir
    AddHandler System.AppDomain.CurrentDomain.AssemblyResolve, AddressOf appDomain_AssemblyResolve
End Sub
Private Function appDomain_AssemblyResolve(ByVal sender As Object, ByVal args As System.ResolveEventArgs) As System.Reflection.Assembly
    Dim name as String = args.Name
    Dim [short] as string 
    
    ' A display name such as "Foo, Culture=neutral" yields "Foo", which is looked up as Foo.dll in
    ' the folder.
    [short] = name.split(","c)(0)
    
    ' Satellite resource assemblies are left unresolved.
    if [short].EndsWith(".resources") then return nothing

    Dim path as String = system.IO.Path.Combine(_directory, [short] & ".dll")
    if not System.IO.File.Exists(path) then return nothing
    
    return system.Reflection.Assembly.LoadFile(path)
End Function


Public Function CollectExtensions as Extension()
    Dim files() as String = System.IO.Directory.GetFiles(_directory, "*.dll")
    Dim types() as System.Type
    Dim typ as System.Type, assm AS system.reflection.assembly
    Dim ar AS New ArrayList()
    Dim f as String 
    Dim exception as Exception
    
    for each f in files
        ' A DLL that is not a .NET assembly makes LoadFile throw; such a file is skipped.
        try
            assm = System.Reflection.assembly.LoadFile(f)
        catch badImage as System.BadImageFormatException
            assm = Nothing
        end try
        if assm IsNot Nothing AndAlso not assm.Equals(System.Reflection.Assembly.GetExecutingAssembly()) then
        ' Empty default: if GetExportedTypes throws, the loop below runs zero times.
        types = New System.Type(-1){}            
        
        try
            types = assm.GetExportedTypes()
        catch exception
        end try
            for each typ in types
                if not typ.IsAbstract AndAlso typ.isSubclassOF(GetType(Extension))    then 
                    try
                        ' Requires a public parameterless constructor; any failure skips the type.
                        Dim ext  as Extension = ctype(ACTIVATOR.CreateInstance(typ), Extension)
                        ar.Add(ext)
                    catch exception
                    end try
                end if
            Next typ
        end if    
    Next f
    'Use an ArrayList to keep track of compatible IPNMLExtensionSerializers.
    Dim er(ar.Count-1) as Extension
    ' With nothing found, er has length zero.
    ar.CopyTo(er)
    
    return er
    
    
End Function
End Class
End Namespace
