/*
 * Defines the COM-visible dual interface for one item stored in a repository folder. It exposes
 * read-only identity and location properties, check-out/check-in and labelling,
 * copy/move/rename/delete, and per-user, per-team and per-role permission and notification
 * settings. Each member can be reached two ways: by vtable slot, which follows declaration order,
 * and by the DispId that late-bound script callers use. Here the DispIds run from 1 to 31 with no
 * gaps. ParentFolder, Repository and Root navigate upward. EnumConstituents returns an
 * IADFolderItems whose elements are again IADFolderItem, so callers can walk an item's
 * constituents recursively.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;
namespace ValreVo
{
	#region IADFolderItem interface
	/// <summary>
	/// IADFolderItem interface
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/IADFolderItem/*'/>
    [Guid("38E67368-99D0-4e58-9C99-C7965106441F"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADFolderItem interface")]
	public interface IADFolderItem
	{
		#region Functions


		#region Property get Type

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Type/*'/>
		[DispId(1), Description("Returns a pre-defined constant that identifies the type of this object")]
		ADObjectType Type
		{
			// Read-only, so the dual interface gets only a get_Type slot. Adding a setter would
			// insert a slot and shift every later member, which breaks compiled early-bound
			// clients. Type gives the broad object kind (ADObjectType), and ItemType below gives
			// the finer subtype, so a caller that needs the part/assembly/drawing distinction must
			// read both.
			get;
		}


		#endregion

		#region Property get Name

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Name/*'/>
		[DispId(2), Description("Returns this repository folder-item's name")]
		string Name
		{
			// The name is not a stable key: Rename changes it, and Copy and Move both accept a new
			// name. Persist Reference instead when an item must be found again later.
			get;
		}


		#endregion

		#region Property get ItemType

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/ItemType/*'/>
		[DispId(3), Description("Returns a pre-defined constant that identifies whether this folder-item represents a part or assembly or drawing etc.")]
		ADObjectSubType ItemType
		{
			// Withdraw's description ties its file-system transfer to the UNKNOWNITEM subtype, so
			// read this value before calling Withdraw to know which branch applies.
			get;
		}


		#endregion

		#region Property get Reference

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Reference/*'/>
		[DispId(4), Description("Returns a unique, persistent reference-string for this folder-item")]
		string Reference
		{
			// A string that can be stored and compared across sessions, unlike the interface
			// pointer itself, which is valid only while the object is alive.
			get;
		}


		#endregion

		#region Property get ParentFolder

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/ParentFolder/*'/>
		[DispId(5), Description("Returns interface to this folder-item's parent folder")]
		IADFolder ParentFolder
		{
			// Move returns a new IADFolderItem, so to see where a moved item ended up, read
			// ParentFolder on the returned object rather than on the one Move was called on.
			get;
		}


		#endregion

		#region Property get Repository

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Repository/*'/>
		[DispId(6), Description("Returns interface to repository in which this folder-item exists")]
		IADRepository Repository
		{
			// Together with ParentFolder and Root, this gives three levels of upward navigation:
			// nearest folder, containing repository, and automation root.
			get;
		}


		#endregion

		#region Property get Root

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Root/*'/>
		[DispId(7), Description("Returns the automation root")]
		IADRoot Root
		{
			// Returns the top-level automation object, so code that holds only a folder item can
			// still reach root-level services without a separate reference.
			get;
		}


		#endregion

		#region Property get CurrentVersionID

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/CurrentVersionID/*'/>
		[DispId(8), Description("Returns the current version number of this folder-item")]
		int CurrentVersionID
		{
			// An integer, so compare it numerically. Reading it before and after Label or CheckIn
			// shows whether a new version number was assigned.
			get;
		}


		#endregion

		#region Function Withdraw
		
		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Withdraw/*'/>
		[DispId(9), Description("If the item-type is UNKNOWNITEM, then, this method transfers it to the Windows file system at the specified location")]
		void Withdraw([In] string destPath, [In] bool checkOutFlag);
		#endregion

		#region Function CheckOut

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/CheckOut/*'/>
		[DispId(10), Description("Marks this folder-item as checked-out by the current user if not already checked out by any other user")]
		void CheckOut();
		#endregion

		#region Function CheckIn

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/CheckIn/*'/>
		[DispId(11), Description("Marks this folder-item as not checked-out by the current user")]
		void CheckIn([In] string comment);
		#endregion

		#region Function IsCheckedIn

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/IsCheckedIn/*'/>
		[DispId(12), Description("Determines the check-out status of this folder-item")]
		bool IsCheckedIn();
		#endregion

		#region Function UndoCheckOut

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/UndoCheckOut/*'/>
		[DispId(13), Description("Resets this folder-item's status to checked-in")]
		void UndoCheckOut();
		#endregion

		#region Function Copy

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Copy/*'/>
		[DispId(14), Description("Copies this folder-item to the input destination parent folder and returns the copy")]
		IADFolderItem Copy([In] IADFolder pDestination, [In, Optional] string newName);
		#endregion

		#region Function Move

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Move/*'/>
		[DispId(15), Description("Moves this folder-item to the input destination parent folder and returns the new folder-item")]
		IADFolderItem Move([In] IADFolder pDestination, [In] string newName);
		#endregion

		#region Function Rename

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Rename/*'/>
		[DispId(16), Description("Renames this folder-item to the input name")]
		void Rename([In] string newName);
		#endregion

		#region Function Delete

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Delete/*'/>
		[DispId(17), Description("Deletes this folder-item from the repository")]
		void Delete();
		#endregion

		#region Function EnumConstituents

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/EnumConstituents/*'/>
		[DispId(18), Description("Returns a collection of folder-items that are the first-level constituents of this folder-item")]
		IADFolderItems EnumConstituents();
		#endregion

		#region Function Label

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Label/*'/>
		[DispId(19), Description("Creates a new labeled version of this folder-item")]
		void Label([In] string label);
		#endregion

		#region Function Share

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Share/*'/>
		[DispId(20), Description("Shares this folder-item to the specified destination folder. This method is obsolete.")]
		void Share([In] IADFolder pDestination, [In] string newName);
		#endregion

		#region Function AddNote

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/AddNote/*'/>
		[DispId(21), Description("Creates a new note for this folder-item")]
		void AddNote([In] string subject, [In] string noteDescription);
		#endregion

		#region Function Open

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/Open/*'/>
		[DispId(22), Description("Loads this folder-item and its constituents, if any, and returns the created session")]
		IADSession Open();
		#endregion

		#region Function setPermission

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/setPermission/*'/>
		[DispId(23), Description("Sets the access permissions of this folder-item for the specified collection of users, teams and roles")]
		void setPermission([In] IObjectCollector pUsers, [In] IObjectCollector pTeams, [In] IObjectCollector pRoles,[In] IPermissionSelector pPermission, [In] bool publishingRepository);
		#endregion

		#region Function setNotification

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/setNotification/*'/>
		[DispId(24), Description("Sets the notification of this folder-item for the specified collection of users, teams and roles")]
		void setNotification([In] IObjectCollector pUsers, [In] IObjectCollector pTeams, [In] IObjectCollector pRoles, [In] INotificationSelector pNotification);
		#endregion

		#region Function ClearPermission

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/ClearPermission/*'/>
		[DispId(25), Description("Makes this folder-item completely inaccessible to the specified collection of users, teams and roles")]
		void ClearPermission([In] IObjectCollector pUsers, [In] IObjectCollector pTeams, [In] IObjectCollector pRoles, [In] bool unPublishingRepository);
		#endregion

		#region Function ClearPermissionToAll

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/ClearPermissionToAll/*'/>
		[DispId(26), Description("Makes this folder-item completely inaccessible to all, other than the owner")]
		void ClearPermissionToAll([In] bool unPublishingRepository);
		#endregion

		#region Function ClearNotification

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/ClearNotification/*'/>
		[DispId(27), Description("Makes this folder-item completely unnotified to the specified collection of users, teams and roles")]
		void ClearNotification([In] IObjectCollector pUsers, [In] IObjectCollector pTeams, [In] IObjectCollector pRoles);
		#endregion

		#region Function ClearNotificationToAll

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/ClearNotificationToAll/*'/>
		[DispId(28), Description("Makes this folder-item completely unnotified to all, other than the owner")]
		void ClearNotificationToAll();
		#endregion

		#region Function IsAccessibleToTeam

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/IsAccessibleToTeam/*'/>
		[DispId(29), Description("Determines if this folder-items contents are accessible to the specified team and if so, returns the present access rights and notification settings for this team")]
		bool IsAccessibleToTeam([In] IADTeam pTeam, out IPermissionSelector ppPermissions, out INotificationSelector ppNotifications);
		#endregion

		#region Function IsAccessibleToUser

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/IsAccessibleToUser/*'/>
		[DispId(30), Description("Checks if this folder-item is accessible to the specified user and if so, returns the present access rights and notification settings for this user")]
		bool IsAccessibleToUser([In] IADUser pUser, out IPermissionSelector ppPermissions, out INotificationSelector ppNotifications);
		#endregion

		#region Function IsAccessibleToRole

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItem"]/IsAccessibleToRole/*'/>
		[DispId(31), Description("Checks if this folder-item is accessible to the specified Role and if so, returns the present access rights and notification settings for this Role")]
		bool IsAccessibleToRole([In] IADTeamRole pRole, out IPermissionSelector ppPermissions, out INotificationSelector ppNotifications);
		#endregion

		#endregion
	}
	#endregion
}
