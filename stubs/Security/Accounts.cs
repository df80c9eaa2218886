// Stand-in for the security pack's account classes (BASecurityService, User, UserInfo). Windows accounts are
// rows of accounts.txt in the local store: DOMAIN\name, password, SID, group SIDs (comma-separated). The
// generic system account (name, domain, password) is kept in service.txt and made on first use.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Principal;
using Agilent.Bioanalyzer.SystemSecurity.SecuredArea;

namespace Agilent.Bioanalyzer.SystemSecurity
{
    public class BASecurityService : IDisposable
    {
        private readonly string[] system_;

        public BASecurityService()
        {
            List<string[]> rows = LocalStore.Read("service.txt");
            if (rows.Count == 0)
            {
                rows.Add(new[] { "CabSystem", Environment.MachineName, Guid.NewGuid().ToString("N") });
                LocalStore.Write("service.txt", rows);
            }
            system_ = rows[0];
        }

        public string CabSystemAccount { get { return system_[0]; } }

        public string CabSystemDomain { get { return system_[1]; } }

        public string CabSystemPassword { get { return system_[2]; } }

        public List<SecuredAreaUser> Users { get { return SecuredArea.SecuredArea.Users; } }

        public void Dispose()
        {
        }
    }

    public class User : IDisposable
    {
        private readonly string account_;
        private readonly string domain_;

        // The user this process runs as.
        public User()
        {
            account_ = Environment.UserName;
            domain_ = Environment.UserDomainName;
            Principal = new WindowsPrincipal(WindowsIdentity.GetCurrent());
        }

        // Logs an account on; there are no logon tokens here, so its Principal stays null.
        public User(string account, string domain, string password)
        {
            // The account must already be a row in accounts.txt. Its name is matched without case,
            // and the password must equal the stored one exactly, case included. No Windows logon
            // takes place in this stub.
            string[] row = UserInfo.Find(LocalStore.Read("accounts.txt"), domain, account);
            if (row == null || row[1] != password)
                throw new UnauthorizedAccessException("Logon failure: unknown user name or bad password.");
            account_ = account;
            domain_ = domain;
        }

        public UserInfo UserInfo { get { return new UserInfo(account_, domain_); } }

        public WindowsPrincipal Principal { get; private set; }

        public void Dispose()
        {
        }
    }

    public class UserInfo : IDisposable
    {
        private readonly string account_;
        private readonly string domain_;

        public UserInfo(string account, string domain)
        {
            if (Find(LocalStore.Read("accounts.txt"), domain, account) == null)
                throw new ArgumentException("No mapping between account names and security IDs was done: " + domain + "\\" + account);
            account_ = account;
            domain_ = domain;
        }

        // Makes the account, or sets the password of the one that exists.
        public static UserInfo Create(string account, string domain, string password)
        {
            List<string[]> rows = LocalStore.Read("accounts.txt");
            string[] row = Find(rows, domain, account);
            if (row == null)
            {
                // SIDs in this stub are not issued by Windows but built from a fixed prefix and
                // the row count: with two rows already stored, the new account gets
                // S-1-5-21-0-0-0-1002.
                row = new[] { domain + "\\" + account, "", "S-1-5-21-0-0-0-" + (1000 + rows.Count), "" };
                rows.Add(row);
            }
            row[1] = password;
            LocalStore.Write("accounts.txt", rows);
            return new UserInfo(account, domain);
        }

        internal static string[] Find(List<string[]> rows, string domain, string account)
        {
            string key = LocalStore.Key(domain, account);
            return rows.FirstOrDefault(r => r[0].ToUpperInvariant() == key);
        }

        public SecurityIdentifier Sid
        {
            get { return new SecurityIdentifier(Find(LocalStore.Read("accounts.txt"), domain_, account_)[2]); }
        }

        public void AddToGroup(WellKnownSidType group)
        {
            string sid = new SecurityIdentifier(group, null).Value;
            List<string[]> rows = LocalStore.Read("accounts.txt");
            string[] row = Find(rows, domain_, account_);
            List<string> groups = row[3].Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).ToList();
            if (!groups.Contains(sid))
                groups.Add(sid);
            row[3] = string.Join(",", groups);
            LocalStore.Write("accounts.txt", rows);
        }

        public void Dispose()
        {
        }
    }
}
