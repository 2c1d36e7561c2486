/*
 * Keeps a user's or role's authorizations as a list of records, each with an integer id and a
 * name, and answers membership checks by id or by name. The plain IsAuthorized checks only search
 * the list. On a miss, the Gui variants show a dialog; if it returns Retry, they open a logon and
 * ask the returned user's own collection the same Gui question. ToString joins the ids into one
 * string, which ToEncryptedString passes to the component's encryption call.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Entities;
using Authorization;
using Dialogs;
using Utilities;

namespace AuthorizationCollections
{
    internal class AuthorizationList : Collection<IAuthorization>, IAuthorizationCollection
    {
        /// <summary>
        /// Ids are kept unique: a record is added only when no existing record has this id, so a
        /// second call with the same id and a different name is ignored.
        /// </summary>
        public void AddAuthorization(string name, int id)
        {
            if (!IsAuthorized(id))
                Add(new AuthorizationRecord(name, id));
        }

        public void RemoveAuthorization(int id)
        {
            foreach (IAuthorization authorization in this)
            {
                if (authorization.Id == id)
                {
                    Remove(authorization);
                    // Leaving the loop right after Remove is required, because continuing a
                    // foreach over a collection that was just changed would throw. Only the first
                    // match is removed, which is the only one when records come in through
                    // AddAuthorization.
                    break;
                }
            }
        }

        public string FindName(int id)
        {
            string authorizationName = string.Empty;

            // Items is cast to List<IAuthorization> to reach FindAll; this holds because the
            // parameterless Collection<T> constructor stores a List<T>. The name of the first
            // match is returned, or an empty string when no id matches.
            List<IAuthorization> foundAuthorizations = ((List<IAuthorization>)Items).FindAll(delegate(IAuthorization authorization)
            {
                return authorization.Id == id;
            });

            if (foundAuthorizations.Count > 0)
                authorizationName = foundAuthorizations[0].Name;

            return authorizationName;
        }
        
        public bool IsAuthorized(int id)
        {
            List<IAuthorization> foundAuthorizations = ((List<IAuthorization>)Items).FindAll(delegate(IAuthorization authorization)
            {
                return authorization.Id == id;
            });
            return foundAuthorizations.Count > 0;
        }

        public bool IsAuthorizedGui(int id)
        {
            List<IAuthorization> foundAuthorizations = ((List<IAuthorization>)Items).FindAll(delegate(IAuthorization authorization)
            {
                return authorization.Id == id;
            });

            if (foundAuthorizations.Count > 0)
                return true;

            // On a miss the check goes to a fresh logon, whose user's collection is asked through
            // IsAuthorizedGui again. A second miss prompts once more, until the dialog is answered
            // with something other than Retry or the logon returns a null user.
            return IsAuthorizedRequestLogon(id);
        }

        private bool IsAuthorizedRequestLogon(string nameRequired)
        {
            AboutDialog messageBox = new AboutDialog();
            System.Windows.Forms.DialogResult dialogResult = messageBox.ShowDialog();
            if (dialogResult == System.Windows.Forms.DialogResult.Retry)
            {
                IUser user = ComponentCreator.Component.ShowLogOn(false);
                if (user != null)
                {
                    if (user.Authorizations.IsAuthorizedGui(nameRequired))
                        return true;
                }
            }
            return false;
        }

        private bool IsAuthorizedRequestLogon(int idRequired)
        {
            AboutDialog messageBox = new AboutDialog();
            System.Windows.Forms.DialogResult dialogResult = messageBox.ShowDialog();
            if (dialogResult == System.Windows.Forms.DialogResult.Retry)
            {
                IUser user = ComponentCreator.Component.ShowLogOn(false);
                if (user != null)
                {
                    if (user.Authorizations.IsAuthorizedGui(idRequired))
                        return true;
                }
            }
            return false;
        }

        public bool IsAuthorized(string name)
        {
            List<IAuthorization> foundAuthorizations = ((List<IAuthorization>)Items).FindAll(delegate(IAuthorization authorization)
            {
                // Names are compared with ==, so the match is ordinal and case-sensitive.
                return authorization.Name == name;
            });
            return foundAuthorizations.Count>0;
        }

        public bool IsAuthorizedGui(string name)
        {
            List<IAuthorization> foundAuthorizations = ((List<IAuthorization>)Items).FindAll(delegate(IAuthorization authorization)
            {
                return authorization.Name == name;
            });
            if (foundAuthorizations.Count > 0)
                return true;

            return IsAuthorizedRequestLogon(name);
        }

        public override string ToString()
        {
            string allAuthorizations;

            StringBuilder sb = new StringBuilder();
            foreach (IAuthorization authorization in Items)
            {
                sb.Append(authorization.Id);
                sb.Append(TextHelpers.DecodeBase64Unicode("fgA="));
            }
            // The final character of the built text is dropped; with ids 3 and 7 the loop first
            // builds 3, the separator, 7, the separator. An empty list has nothing to drop and
            // returns an empty string.
            if (sb.Length > 0)
                sb.Remove(sb.Length - 1, 1);
            allAuthorizations = sb.ToString();
            return allAuthorizations;
        }

        public string ToEncryptedString()
        {
            return ComponentCreator.Component.GetSimpleEncryption(ToString());
        }
    }
}
