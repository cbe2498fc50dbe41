/*
 * Declares the COM-visible dual interface for a repository folder. It covers navigation to
 * sub-folders, items, parent, repository and root, depositing a file, and copying, moving,
 * renaming, deleting and creating sub-folders. It also sets, clears and queries permissions and
 * notifications for users, teams and roles. Each permission and notification method takes an
 * ADSecureObjectType first, plus flags that decide whether the change spreads to sub-folders and
 * items. DispIds and member order are part of the binary contract here too.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
    // Interfaces

    [Guid("E5A7FCF8-E423-499f-B2FD-8CA23068A805")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADFolder interface")]
    public interface IADFolder
	{
		[DispId(1)]
		ADObjectType Type
		{
			[Description("Returns a pre-defined constant that identifies the type of this object")]
			get;
		}

		[DispId(2)]
		string Name
		{
			[Description("Returns this repository folder's name")]
			get;
		}

		[DispId(3)]
		string Reference
		{
			[Description("Returns a unique, persistent reference-string for this folder")]
			get;
		}

		[DispId(4)]
		IADFolders SubFolders
		{
			[Description("Returns a collection containing this folder's sub-folders")]
			get;
		}

		[DispId(5)]
		IADFolderItems FolderItems
		{
			[Description("Returns a collection containing this folder's folder items")]
			get;
		}

		[DispId(6)]
		IADFolder ParentFolder
		{
			[Description("Returns interface to this folder's parent folder")]
			get;
		}

		[DispId(7)]
		IADRepository Repository
		{
			[Description("Returns interface to repository in which this folder exists")]
			get;
		}

        /// <summary>
        /// Root is written on one line but is a read-only property like the others, with its
        /// description on the getter.
        /// </summary>
        [DispId(8)]
        IADRoot Root { [Description("Returns the automation root")] get; }

		[DispId(9), Description("Determines if this folder corresponds to the recycle bin")]
		bool IsRecycleBin();

		/// <summary>
		/// checkInFlag is a managed bool, which default COM interop marshalling for interface
		/// parameters maps to VARIANT_BOOL.
		/// </summary>
		[DispId(10), Description("Deposits the given file as an unknown item in this folder")]
		void Deposit([In] string fileName, [In] bool checkInFlag);

		/// <summary>
		/// The Optional attribute lets COM callers omit newName, while Move has no such attribute,
		/// so its newName must always be supplied.
		/// </summary>
		[DispId(11), Description("Copies this folder and contents to the input destination parent folder and returns the copy")]
		IADFolder Copy([In] IADFolder pDestination, [In, Optional] string newName);

		[DispId(12), Description("Moves this folder and contents to the input destination parent folder and returns the new folder")]
		IADFolder Move([In] IADFolder pDestination, [In] string newName);

		[DispId(13), Description("Renames this folder to the input name")]
		void Rename([In] string folderName);

		[DispId(14), Description("Deletes this folder and its contents from the repository")]
		void Delete();

		[DispId(15), Description("Creates a new sub-folder with the given name under this folder and returns its interface")]
		IADFolder CreateSubFolder([In] string folderName);

		/// <summary>
		/// Users, teams and roles arrive as three separate IObjectCollector collections; the two
		/// apply flags extend the change to sub-folders and items, and publishingRepository is a
		/// separate flag.
		/// </summary>
		[DispId(16), Description("Sets the access permissions of this folder for the specified collection of users, teams and roles on a secure object type basis")]
		void setPermission([In] ADSecureObjectType secureObjectType,[In] IObjectCollector pUsers, [In] IObjectCollector pTeams, [In] IObjectCollector pRoles, [In] IPermissionSelector pPermissions, [In] bool applyToAllSubFolders, [In] bool applyToAllItems, [In] bool publishingRepository);

		[DispId(17), Description("Sets the notification of this folder for the specified collection of users, teams and roles on a secure object type basis")]
		void setNotification([In] ADSecureObjectType secureObjectType,[In] IObjectCollector pUsers, [In] IObjectCollector pTeams, [In] IObjectCollector pRoles, [In] INotificationSelector pNotification, [In] bool applyToAllSubFolders, [In] bool applyToAllItems);

		/// <summary>
		/// ClearPermission has the same shape as setPermission but has no permission selector and
		/// takes unPublishingRepository in place of publishingRepository. The ToAll variants also
		/// drop the three collections.
		/// </summary>
		[DispId(18), Description("Makes this folder completely inaccessible to the specified collection of users, teams and roles on a secure object type basis")]
		void ClearPermission([In] ADSecureObjectType secureObjectType,[In] IObjectCollector pUsers, [In] IObjectCollector pTeams, [In] IObjectCollector pRoles, [In] bool applyToAllSubFolders, [In] bool applyToAllItems, [In] bool unPublishingRepository);

		[DispId(19), Description("Makes this folder completely inaccessible to all, other than the owner on a secure object type basis")]
		void ClearPermissionToAll([In] ADSecureObjectType secureObjectType,[In] bool applyToAllSubFolders, [In] bool applyToAllItems, [In] bool unPublishingRepository);

		/// <summary>
		/// Clearing notifications takes no publishing flag, matching setNotification, which has
		/// none either.
		/// </summary>
		[DispId(20), Description("Makes this folder completely unnotified to the specified collection of users, teams and roles on a secure object type basis")]
		void ClearNotification([In] ADSecureObjectType secureObjectType, [In] IObjectCollector pUsers, [In] IObjectCollector pTeams, [In] IObjectCollector pRoles, [In] bool applyToAllSubFolders, [In] bool applyToAllItems);

		[DispId(21), Description("Makes this folder completely unnotified to all, other than the owner on a secure object type basis")]
		void ClearNotificationToAll([In] ADSecureObjectType secureObjectType, [In] bool applyToAllSubFolders, [In] bool applyToAllItems);

		/// <summary>
		/// All three IsAccessibleTo methods share one shape: a single team, user or role goes in, a
		/// bool comes back, and both selectors come out through out parameters. A caller must
		/// therefore declare both variables even when it needs only the bool.
		/// </summary>
		[DispId(22), Description("Determines if this folder's contents are accessible to the specified team and if so, returns the present access rights and notification settings for this team")]
		bool IsAccessibleToTeam([In] IADTeam pTeam, out IPermissionSelector ppPermissions, out INotificationSelector ppNotifications);

		[DispId(23), Description("Checks if this folder is accessible to the specified user and if so, returns the present access rights and notification settings for this user")]
		bool IsAccessibleToUser([In] IADUser pUser, out IPermissionSelector ppPermissions, out INotificationSelector ppNotifications);

		[DispId(24), Description("Checks if this folder is accessible to the specified Role and if so, returns the present access rights and notification settings for this Role")]
		bool IsAccessibleToRole([In] IADTeamRole pRole, out IPermissionSelector ppPermissions, out INotificationSelector ppNotifications);
	}
}
