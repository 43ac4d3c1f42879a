/*
 * Declares a service that lists mail accounts. Three flags filter the list, and
 * EMailAccountsChanged signals changes to the account set.
 */
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Interfaces;
using System;
using System.Collections.Generic;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces
{
    public interface IMailAccountManager : IFactorySupport, IDisposable
    {
        string	TheServiceName { get; }
        event CEventGenericDefs.TEventOnChanged		EMailAccountsChanged;
        List<IMailAccountManagerDef.EMailAccountInfo>  GetAccounts(bool activeOnly, bool includeSendOnlyAccounts, bool includeGoSyncAccounts);
    }
}
