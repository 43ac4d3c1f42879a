/*
 * This works like the app service but keys every eFach operation by logical name. Document lists
 * are bindable lists of IDMSSignificantData instead of IEPFAppDataRepresentation. Attachments come
 * from a separate getAttachmentList call rather than a nested list on each row.
 */
using System.Collections.Generic;
using System.ComponentModel;
using talrevik.business.epostfach.core.DataLayer.Document;
using talrevik.business.epostfach.core.BusinessLayer.Interfaces;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.DataLayer.ElementarData.Interfaces;


namespace talrevik.business.epostfach.core.BusinessLayer.Interfaces
{
    public interface IEPFFeatures
    {
        event IEPFFeaturesDef.TEPFFEventOnInit OnInit;
        event IEPFFeaturesDef.TEPFFEventOnInit OnInitComplete;

        void start (IEPFSettingProvider epfSettingProvider = null);
        void start (string sEPFSettingImplName);

        void stop ();

        IEPostfach TheEPF { get; }

        List<string> EFachLogicalNameList { get; }

        /// <summary>
        /// The string here is a logical name, the kind EFachLogicalNameList returns, not the
        /// id-or-directory string that IEPFAppService.getEFach accepts.
        /// </summary>
        IEFach getEFach (string sLogicalName);

        IEFach openEFach (string sLogicalName);
        void closeEFach (string sLogicalName);

        BindingList<IDMSSignificantData> getDocumentList (IEFach ef);
        BindingList<IDMSSignificantData> getDocumentList (string sLogicalName);
        /// <summary>
        /// Takes a row from one of the getDocumentList results and returns its attachments as a new
        /// list of the same type.
        /// </summary>
        BindingList<IDMSSignificantData> getAttachmentList (IDMSSignificantData dmsDoc);

    }
}
