// Part of the host stand-in: what the host does with one application's documents. Each
// application (Excel, Word, PowerPoint) has one class implementing this, found by reflection.
namespace OfficeHost
{
    public interface IDocumentKind
    {
        /// <summary>The root element of the stand-in's document files, e.g. "workbook".</summary>
        string RootElement { get; }
        /// <summary>The add-ins' registry key under the engine's key, e.g. "WORD" (the batch inputs).</summary>
        string RegistryKey { get; }
        /// <summary>The application object with no document open.</summary>
        object CreateApplication();
        void Open(object application, string path);
        /// <summary>Selects what the user names in the host's selection field.</summary>
        void Select(object application, string selection);
        /// <summary>Saves the active document; a new one beside documentPath. Returns its file.</summary>
        string Save(object application, string documentPath);
        /// <summary>A plain text view of the active document.</summary>
        string Describe(object application);
    }
}
