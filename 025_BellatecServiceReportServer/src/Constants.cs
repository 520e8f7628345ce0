/*
 * Holds the shared literal values used across the server: language ID settings, file dialog
 * filters with their save indexes, file extensions, label and language-name file naming patterns,
 * and window sizes.
 */
using System.Windows.Forms;

namespace Bellatec.ServiceReportServer
{
    internal class Constants
    {
        /// <summary>
        /// Four characters long, matching LanguageIDLength.
        /// </summary>
        public const string DefaultLanguage = "0009";

        public const int LanguageIDLength = 4;

        /// <summary>
        /// Each filter entry is a "description|pattern" pair, and one entry can hold several
        /// patterns separated by ";".
        /// </summary>
        public const string OpenFileDialogFilter = "All Service Report Files (*.stw; *.xml)|*.stw;*.xml|Service Report Files (*.stw)|*.stw|Service Report XML Files (*.xml)|*.xml";

        public const string SaveFileDialogFilter = "Service Report Files (*.stw)|*.stw|Service Report XML Files (*.xml)|*.xml";

        /// <summary>
        /// WinForms FilterIndex counts from 1, so these two values follow the entry order in
        /// SaveFileDialogFilter and must change if that order changes.
        /// </summary>
        public const int SaveFileDialogFilterIndexSTW = 1;

        public const int  SaveFileDialogFilterIndexXML = 2;

        public const string ExportFileDialogFilter = "PDF Files (*.pdf)|*.pdf";

        /// <summary>
        /// These extensions have no leading dot, unlike LabelFileExtension.
        /// </summary>
        public const string FileExtensionSTW = "stw";

        public const string FileExtensionXML = "xml";

        public const string FileExtensionPDF = "pdf";

        /// <summary>
        /// The four "?" placeholders sit where a four-character language ID goes.
        /// </summary>
        public const string LabelFileWildcard = "SERVICE_REPORT_LABEL_????.xml";

        public const string LabelFileExtension = ".xml";

        public const string LangNameFilePrefix = "SERVICE_REPORT_LANG_NAME_";

        public const string LangNameFileExtension = ".xml";

        /// <summary>
        /// Selects every child element of a STRINGS element.
        /// </summary>
        public const string XPathLangNameStrings = "STRINGS/*";

        public const int defaultWindowWidth = 1000;

        public const int defaultWindowHeight = 680;

        /// <summary>
        /// These minimums stay below the default width and height.
        /// </summary>
        public const int minimumWindowWidth = 400;

        public const int minimumWindowHeight = 400;
    }
}
