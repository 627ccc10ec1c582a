using System;
using System.IO;

namespace PelbeTor.Shared;

/// <summary>Converts paths to the Windows extended-length form for SQLite;
/// on other platforms paths pass through unchanged.</summary>
internal static class SqliteLibraryPath
{
    public static string ExtendedPath(string path)
    {
        // Only Windows paths are rewritten.
        if (Path.DirectorySeparatorChar != '\\') return path;
        string full = Path.GetFullPath(path);
        // A path that already carries the extended prefix is left as is, so the prefix is never
        // added twice.
        if (!full.StartsWith("\\\\?\\", StringComparison.Ordinal))
        {
            // A UNC path "\\server\share" becomes "\\?\UNC\server\share".
            full = full.StartsWith("\\\\", StringComparison.Ordinal)
                ? "\\\\?\\UNC\\" + full.Substring(2)
                : "\\\\?\\" + full;
        }
        return full;
    }

    /// <summary>Builds a read-only SQLite URI from the extended-length path,
    /// escaping each path segment and selecting the win32-longpath VFS.</summary>
    public static string ReadOnlyDataSource(string path)
    {
        if (Path.DirectorySeparatorChar != '\\') return path;
        string extended = ExtendedPath(path);
        // Each segment is escaped separately and the backslashes are rejoined as %5C, so
        // separators survive inside the URI.
        string[] parts = extended.Split('\\');
        // mode=ro opens the database read-only.
        return "file:" + string.Join("%5C", Array.ConvertAll(parts, Uri.EscapeDataString)) +
            "?mode=ro&vfs=win32-longpath";
    }
}
