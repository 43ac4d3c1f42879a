/*
 * Lists three document formats; DOCX is the default zero value.
 */
namespace Selvolio.Office.Controls
{
    public enum FileFormat
    {
        DOCX,
        DOC,
        RTF
    }
}
