/*
 * Keeps the signed-in user's logins, templates, workgroups and grouped credentials in bindable
 * lists, kept in step with the server through an IBookmarkProvider chosen by name.
 * LoadUserDataAsync depends on a logon having been tried, because the offline store is keyed by
 * LoginResult.UserName. It loads from the server when the logon succeeded online, caches the
 * result, and otherwise reads that cache. Each successful save or delete rewrites the cache from
 * Snapshot, which holds only items that have server ids. UserDataCache tells the rest of the
 * client where the data came from and whether it may be edited.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using CalmeMex.Desktop.Service.ServiceProvider;
using CalmeMex.Model.Common;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Model.Common.Enumerations;
using CalmeMex.Model.Common.V2Api;
using log4net;

namespace CalmeMex.Desktop.Service
{
    /// <summary>
    /// The user's logins, templates, workgroups and grouped credentials, loaded from the server (and
    /// then cached on this computer) or, without the server, from that cache.
    /// </summary>
    public class BookmarkService
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private readonly DesktopUserContext _context;
        private readonly IBookmarkProvider _provider;
        private readonly bool _readOnlyIfCacheLoad;

        public BookmarkService(DesktopUserContext context, string providerType, bool readOnlyIfCacheLoad)
        {
            _context = context;
            _readOnlyIfCacheLoad = readOnlyIfCacheLoad;
            _provider = BookmarkProviders.Create(providerType, context);
        }

        /// <summary>
        /// Reports whether BookmarkProviders.Create returned a provider for the given type name.
        /// </summary>
        public bool HasProvider => _provider != null;

        /// <summary>
        /// Each load replaces this object rather than updating it. Until the first load it is a
        /// default instance.
        /// </summary>
        public UserDataCache UserDataCache { get; private set; } = new UserDataCache();

        public BindingList<DesktopBookmark> AllBookmarks { get; set; } = new BindingList<DesktopBookmark>();
        public List<DesktopWorkgroup> AllGroups { get; set; } = new List<DesktopWorkgroup>();
        public BindingList<GroupCredential> AllGroupedCredentials { get; set; } = new BindingList<GroupCredential>();
        public BindingList<DesktopApplicationTemplate> AllTemplates { get; set; } = new BindingList<DesktopApplicationTemplate>();

        private string CacheUser => _context.LoginResult.UserName;

        public async Task LoadUserDataAsync(DesktopUserContext context, bool readOnlyIfCacheLoad)
        {
            // Both flags are needed: a successful logon without web connectivity goes straight to
            // the offline cache.
            if (context.LoginResult.Successful && context.LoginResult.HasWebConnectivity)
            {
                try
                {
                    var data = await _provider.LoadAsync().ConfigureAwait(false);
                    Use(data);
                    // Written only after Use succeeds, so the cache holds the server's last
                    // complete answer.
                    OfflineStore.Write(CacheUser, "vault", data);
                    UserDataCache = new UserDataCache { IsValid = true, MessageToUser = "Logins loaded from the server." };
                    return;
                }
                catch (Exception e)
                {
                    // Any failure, including one thrown by Use, falls through to the offline
                    // cache.
                    log.Warn("Loading the user's data from the server failed; using the offline cache", e);
                }
            }

            // There is no cache lookup without a user name, that is, before a logon has been
            // tried.
            var cached = CacheUser == null ? null : OfflineStore.Read<UserData>(CacheUser, "vault");
            if (cached == null)
            {
                UserDataCache = new UserDataCache { MessageToUser = "Your logins could not be loaded: the server cannot be reached and there is no offline copy." };
                return;
            }
            Use(cached);
            // IsReadOnly comes from this call's parameter. The message shows when the cache was
            // written, in the short "g" date and time format.
            UserDataCache = new UserDataCache
            {
                IsValid = true,
                IsOfflineCache = true,
                IsReadOnly = readOnlyIfCacheLoad,
                MessageToUser = $"Offline: logins loaded from this computer's copy of {OfflineStore.WrittenAt(CacheUser, "vault"):g}."
            };
        }

        private void Use(UserData data)
        {
            // ToDictionary throws on duplicate template ids. From the server branch, that makes
            // the load fall back to the cache.
            var templates = data.Templates.ToDictionary(t => t.DataSetInstanceTemplateId);
            foreach (var bookmark in data.Bookmarks)
            {
                // A login whose template is not loaded gets a null ApplicationTemplate instead of
                // failing.
                templates.TryGetValue(bookmark.DataSetInstanceTemplateId, out var template);
                bookmark.ApplicationTemplate = template;
            }
            foreach (var workgroup in data.Workgroups)
            {
                workgroup.Templates = workgroup.TemplateIds.Where(templates.ContainsKey).Select(id => templates[id]).ToList();
            }
            // New list objects are assigned, so anything bound to the old lists keeps showing the
            // old data until it binds to the new ones.
            AllTemplates = new BindingList<DesktopApplicationTemplate>(data.Templates);
            AllBookmarks = new BindingList<DesktopBookmark>(data.Bookmarks);
            AllGroups = data.Workgroups;
            AllGroupedCredentials = new BindingList<GroupCredential>(data.GroupCredentials);
        }

        /// <summary>
        /// Leaves out logins and templates with no positive id, so unsaved items are missing after
        /// an offline reload.
        /// </summary>
        private UserData Snapshot()
        {
            return new UserData
            {
                Bookmarks = AllBookmarks.Where(b => b.DataSetInstanceId > 0).ToList(),
                Templates = AllTemplates.Where(t => t.DataSetInstanceTemplateId > 0).ToList(),
                Workgroups = AllGroups,
                GroupCredentials = AllGroupedCredentials.ToList()
            };
        }

        /// <summary>
        /// Sends every modified template and login to the server and takes over their new ids.
        /// </summary>
        public async Task<ApiBaseResponse> SaveBookmarkDataAsync()
        {
            // The cache is marked disabled while the save runs; finally clears the mark even when
            // the save fails.
            UserDataCache.IsDisabled = true;
            try
            {
                var templates = AllTemplates.Where(t => t.IsModified).ToList();
                // Logins without a positive id are sent even when they are not marked modified.
                var bookmarks = AllBookmarks.Where(b => b.IsModified || b.DataSetInstanceId <= 0).ToList();
                var result = await _provider.SaveAsync(templates, bookmarks, BookmarkEncryptionHelper.EncryptUsing).ConfigureAwait(false);
                if (!result.Successful)
                {
                    return result;
                }
                // Ids are matched by position, so the server must return them in the order they
                // were sent. For example, if templates -1 and -2 are sent and ids 57 and 58 come
                // back, -1 becomes 57 and logins that pointed at -1 now point at 57. Templates
                // with no returned id keep their old id and stay modified.
                for (var i = 0; i < templates.Count && i < result.TemplateIds.Count; i++)
                {
                    var oldId = templates[i].DataSetInstanceTemplateId;
                    templates[i].DataSetInstanceTemplateId = result.TemplateIds[i];
                    templates[i].IsModified = false;
                    foreach (var bookmark in AllBookmarks.Where(b => b.DataSetInstanceTemplateId == oldId))
                    {
                        bookmark.DataSetInstanceTemplateId = result.TemplateIds[i];
                    }
                }
                // Matched by position in the same way. Logins with no returned id keep id 0 or
                // less and are sent again next time.
                for (var i = 0; i < bookmarks.Count && i < result.BookmarkIds.Count; i++)
                {
                    bookmarks[i].DataSetInstanceId = result.BookmarkIds[i];
                    bookmarks[i].IsModified = false;
                }
                // The cache is written only after a successful save, with the new ids already
                // applied.
                OfflineStore.Write(CacheUser, "vault", Snapshot());
                return result;
            }
            catch (Exception e)
            {
                log.Error("Saving the user's data failed", e);
                // Exceptions become a failed response, with the exception message as Result,
                // instead of reaching the caller.
                return new ApiBaseResponse { Successful = false, Result = e.Message };
            }
            finally
            {
                UserDataCache.IsDisabled = false;
            }
        }

        /// <summary>
        /// Deletes a template and, for every user, its logins.
        /// </summary>
        public async Task<ApiBaseResponse> DeleteTemplateAsync(DesktopApplicationTemplate template)
        {
            try
            {
                // A template that was never saved (id 0 or less) is removed locally without
                // calling the server.
                var result = template.DataSetInstanceTemplateId > 0
                    ? await _provider.DeleteTemplateAsync(template.DataSetInstanceTemplateId).ConfigureAwait(false)
                    : new ApiBaseResponse { Successful = true };
                if (result.Successful)
                {
                    // ToList takes a copy first, because removing items from a BindingList while
                    // enumerating it throws.
                    foreach (var bookmark in AllBookmarks.Where(b => b.DataSetInstanceTemplateId == template.DataSetInstanceTemplateId).ToList())
                    {
                        AllBookmarks.Remove(bookmark);
                    }
                    AllTemplates.Remove(template);
                    OfflineStore.Write(CacheUser, "vault", Snapshot());
                }
                return result;
            }
            catch (Exception e)
            {
                log.Error("Deleting the template failed", e);
                return new ApiBaseResponse { Successful = false, Result = e.Message };
            }
        }

        public async Task DeleteBookmarkAsync(DesktopBookmark bookmark)
        {
            // Unlike DeleteTemplateAsync, a server failure throws InvalidOperationException
            // carrying the server's message. The login is removed and the cache rewritten only
            // when no failure occurs.
            if (bookmark.DataSetInstanceId > 0)
            {
                var result = await _provider.DeleteBookmarkAsync(bookmark.DataSetInstanceId).ConfigureAwait(false);
                if (!result.Successful)
                {
                    throw new InvalidOperationException(result.Result);
                }
            }
            RemoveBookmark(bookmark);
            OfflineStore.Write(CacheUser, "vault", Snapshot());
        }

        /// <summary>
        /// A new, unsaved login of the template, added to AllBookmarks.
        /// </summary>
        public DesktopBookmark CreateNewBookmark(DesktopApplicationTemplate template)
        {
            // Copies the template's defaults. The login has id 0 and IsModified set, so the next
            // save sends it. It gets no bookmark key until its credentials are first set.
            var bookmark = new DesktopBookmark
            {
                Title = template.ApplicationName,
                DataSetInstanceTemplateId = template.DataSetInstanceTemplateId,
                PathToApp = template.PathToApp,
                CommandLineArgs = template.CommandLineArgs,
                AutoTypeExpression = template.AutoTypeExpression,
                ApplicationTemplate = template,
                IsModified = true
            };
            AllBookmarks.Add(bookmark);
            return bookmark;
        }

        public void RemoveBookmark(DesktopBookmark bookmark)
        {
            AllBookmarks.Remove(bookmark);
        }

        public async Task AuditLoginActionAsync(DesktopUserContext context, AuditAction action, string message)
        {
            if (context.LoginResult.Successful)
            {
                // Checks only Successful, not HasWebConnectivity. Exceptions from the provider
                // reach the caller.
                await _provider.AuditAsync(action, message, null).ConfigureAwait(false);
            }
        }

        public void AuditBookmarkAction(DesktopBookmark bookmark, AuditAction action)
        {
            if (bookmark == null || !_context.LoginResult.Successful || !_context.LoginResult.HasWebConnectivity)
            {
                return;
            }
            try
            {
                // Waits on the calling thread until the audit finishes. Any failure, which Wait
                // wraps in an AggregateException, is logged as a warning and not rethrown.
                _provider.AuditAsync(action, bookmark.Title, bookmark.DataSetInstanceId).Wait();
            }
            catch (Exception e)
            {
                log.Warn("Audit failed", e);
            }
        }
    }
}
