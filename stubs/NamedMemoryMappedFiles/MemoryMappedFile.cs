// Stand-in: named memory-mapped files shared between processes, which Mono lacks.
// Named memory-mapped files that another process can open, as the device manager (014) and
// TALDARIOReader.exe (029) share the "_elfxml_<id>_" map. Mono keeps a named map inside the process
// that makes it, so under Mono the name stands for a file of that name in the temp folder, which
// both processes map; on .NET the named map itself is used. The class lies in the global namespace,
// so the callers' MemoryMappedFile.CreateNew / OpenExisting reach it as they are written.
using System;
using System.IO;
using System.IO.MemoryMappedFiles;

public sealed class MemoryMappedFile : IDisposable
{
    private static readonly bool OnMono = Type.GetType("Mono.Runtime") != null;
    private readonly System.IO.MemoryMappedFiles.MemoryMappedFile map;
    private readonly string createdFile;

    private MemoryMappedFile(System.IO.MemoryMappedFiles.MemoryMappedFile map, string createdFile)
    {
        this.map = map;
        this.createdFile = createdFile;
    }

    public static MemoryMappedFile CreateNew(string mapName, long capacity)
    {
        if (!OnMono)
            return new MemoryMappedFile(System.IO.MemoryMappedFiles.MemoryMappedFile.CreateNew(mapName, capacity), null);
        string path = Path.Combine(Path.GetTempPath(), mapName);
        return new MemoryMappedFile(System.IO.MemoryMappedFiles.MemoryMappedFile.CreateFromFile(path, FileMode.CreateNew, null, capacity), path);
    }

    public static MemoryMappedFile OpenExisting(string mapName)
    {
        if (!OnMono)
            return new MemoryMappedFile(System.IO.MemoryMappedFiles.MemoryMappedFile.OpenExisting(mapName), null);
        return new MemoryMappedFile(System.IO.MemoryMappedFiles.MemoryMappedFile.CreateFromFile(Path.Combine(Path.GetTempPath(), mapName), FileMode.Open), null);
    }

    public MemoryMappedViewAccessor CreateViewAccessor()
    {
        return map.CreateViewAccessor();
    }

    public void Dispose()
    {
        map.Dispose();
        if (createdFile != null)
            File.Delete(createdFile);
    }
}
