using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Text;
using GarteRen;

using SourceSafeTypeLib;

namespace VssFunctions
{
	/// <summary>
	/// LANLENOR - Provides wrapper class over the VSS COM DLL so sub classes all return strings.
	/// This allows VSS to be easily accessed from Perl.
	/// </summary>
	public class LANLENORFunctions
	{
		//definitions
		const string proj_Root = "$/";
		/// <summary>
		/// Null until OpenDB runs, and null again after CloseDB. Calls that use it at those times
		/// throw or return error text.
		/// </summary>
		SourceSafeTypeLib.VSSDatabase VSS_Database;
		/// <summary>
		/// Holds the password passed to the last OpenDB call that succeeded. GetUserPassword hands
		/// it back as is.
		/// </summary>
		string CurrentPassword;

		/// <summary>
		/// Values arriving as WhatToFind in GetLatestVersionInfo are cast to this enum. An integer
		/// outside 1..5 matches no case, so ItemData stays all null.
		/// </summary>
		private enum Latest : int
		{
			Comment = 1,
			Label = 2,
			VersionNumber = 3,
			Date = 4,
			LabelComment = 5
		}

		/// <summary>
		/// Returns the active Window's DomainName & login
		/// </summary>
		public string getIdentity()
		{
			// The process's Windows identity, as writeFile reports it.
			return WindowsIdentity.GetCurrent().Name;
		}

		/// <summary>
		/// Files found checked out, collected by GetCheckedOutFiles
		/// </summary>
		public string[,] checkedOutFiles = new string[1,12];


		/// <summary>
		/// Adds the specified project to the SourceSafe database.
		/// </summary>
		/// <param name="ParentProject">Parent project to add new item to</param>
		/// <param name="ItemToAddPath">Name and Local PC path of item to add</param>
		/// <param name="AddComment">Comment for add operation</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string AddItem(string ParentProject, string ItemToAddPath, string AddComment, int Flags)
		{
			try
			{
				// ParentProject must name an existing, non-deleted project, or get_VSSItem throws
				// and the text is returned.
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ParentProject, false);
				VSS_Item.Add(ItemToAddPath, AddComment, Flags);
			}
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}
			//Return success
			return "";
		}

		/// <summary>
		/// Add a new user to the database
		/// </summary>
		/// <param name="UserName">New user name</param>
		/// <param name="Password">Password of new user</param>
		/// <param name="ReadOnly">True = User has read only rights</param>
		/// <returns>String description of exception or empty string</returns>
		public string AddUser(string UserName, string Password, bool ReadOnly)
		{
			try
			{
				VSS_Database.AddUser(UserName, Password, ReadOnly);
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			//**User has been added**
			return "";	//success
		}

		/// <summary>
		/// Find out if project rights are enabled in the database to enforce security
		/// </summary>
		/// <param name="Enabled">True = project rights are turned on; False = off</param>
		/// <returns>String description of exception or empty string</returns>
		public string AreProjectRightsEnabled(ref bool Enabled)
		{
			try
			{
				// Only written when the read succeeds. On error the caller's value is left
				// unchanged.
				Enabled = VSS_Database.ProjectRightsEnabled;
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Branch a file off from its original location
		/// </summary>
		/// <param name="ItemToBranch">Name of file to branch</param>
		/// <param name="Comment">Comment for branch operation</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string BranchItem(string ItemToBranch, string Comment, int Flags)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemToBranch, false);
				VSS_Item.Branch(Comment, Flags);
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Changes the password of the specified user
		/// </summary>
		/// <param name="NewPassword">New Password</param>
		/// <param name="UserName">User to change password for</param>
		/// <returns>String description of exception or empty string</returns>
		public string ChangePassword(string NewPassword, string UserName)
		{
			try
			{
				SourceSafeTypeLib.VSSUser User = VSS_Database.get_User(UserName);
				// The change is made through the COM user object. No local state is updated.
				User.Password = NewPassword;
				//**Password has been changed**
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Change user name
		/// </summary>
		/// <param name="UserName">User to change name for</param>
		/// <param name="NewName">User's new name</param>
		/// <returns>String description of exception or empty string</returns>
		public string ChangeUserName(string UserName, string NewName)
		{
			try
			{
				SourceSafeTypeLib.VSSUser User = VSS_Database.get_User(UserName);
				User.Name = NewName;
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			//**Name has been changed**
			return "";
		}

		/// <summary>
		/// Change a user's rights so they are a read only user
		/// </summary>
		/// <param name="UserName">User to change rights for</param>
		/// <param name="ReadOnly">True = Cannot make any changes</param>
		/// <returns>String description of exception or empty string</returns>
		public string ChangeUserReadOnlyRights(string UserName, bool ReadOnly)
		{
			try
			{
				SourceSafeTypeLib.VSSUser User = VSS_Database.get_User(UserName);
				User.ReadOnly = ReadOnly;
				//**User's rights have been changed**
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Check the specified file into the database
		/// </summary>
		/// <param name="ItemToCheckIn">Project/file name</param>
		/// <param name="CheckInPath">Local PC path to check file from</param>
		/// <param name="Comment">Check in comment</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string CheckInItem(string ItemToCheckIn, string CheckInPath, ref string Comment, int Flags)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemToCheckIn, false);
				// Comment is passed by ref but is not reassigned here.
				VSS_Item.Checkin(Comment, CheckInPath, Flags);
			}
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}
			//Return success
			return "";
		}

		/// <summary>
		/// Check out the specified file
		/// </summary>
		/// <param name="ItemToCheckOut">Project/File to checkout</param>
		/// <param name="CheckOutPath">Local PC path to use during checkout</param>
		/// <param name="Comment">CheckOut comment</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string CheckOutItem(string ItemToCheckOut, string CheckOutPath, ref string Comment, int Flags)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemToCheckOut, false);
				VSS_Item.Checkout(Comment, CheckOutPath, Flags);
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Returns a older version of the file, and checks it out
		/// </summary>
		/// <param name="Comment">Check out comment</param>
		/// <param name="ItemPath">Project/file path</param>
		/// <param name="VersionNumber">Version Number to get</param>
		/// <param name="LocalPath">Local PC path to checkout file to</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string CheckOutVersion(string Comment, string ItemPath, int VersionNumber, string LocalPath, int Flags)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemPath, false);
				SourceSafeTypeLib.VSSItem VSS_VersionItem = VSS_Item.get_Version(VersionNumber);
				// Flags is accepted but not passed on. The checkout always uses 0.
				VSS_VersionItem.Checkout(Comment, LocalPath, 0);
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get a file specified by the supplied version label, and check it out.
		/// </summary>
		/// <param name="Comment">Check out comment</param>
		/// <param name="ItemPath">Project/file path</param>
		/// <param name="VersionLabelCount">YYYYMMDD.HHMMSS</param>
		/// <param name="LocalPath">Local PC path to checkout to</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string CheckOutVersionByLabel(string Comment, string ItemPath, string VersionLabelCount, string LocalPath, int Flags)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemPath, false);
				// VersionLabelCount goes to the string overload of get_Version, so it is matched
				// as a label.
				SourceSafeTypeLib.VSSItem VSS_VersionItem = VSS_Item.get_Version(VersionLabelCount);
				// As in CheckOutVersion, Flags is not used and 0 is passed.
				VSS_VersionItem.Checkout(Comment, LocalPath, 0);
			}
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}
			//Return success
			return "";
		}

		/// <summary>
		/// Shutdown the connection to the Sourcesafe database
		/// </summary>
		/// <returns>String description of exception or empty string</returns>
		public string CloseDB()
		{
			//Clear the variable if we use close we
			//cant open again.
			try
			{
				// The COM object is released before the reference is dropped; disposeObject's
				// error text (nothing to release) is not this call's failure.
				disposeObject();
				VSS_Database = null;
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Creates a new child project under the selected parent project
		/// </summary>
		/// <param name="path">of the project </param>
		/// <param name="comment">CommentFor Creatind the project</param>
		/// <returns>String description of exception or empty string</returns>
		public string CreateProject (string path, string comment)
		{
			
			try
			{
				// The path is split on '/'. For example, "$/A/B" gives ["$", "A", "B"]. This
				// creates A under "$", then B under "$/A".
				string[] folders = path.Split('/');
				string tempProjPath = folders[0];
				string result = "";
				for (int i =1; i < folders.Length; i ++)
				{

					// Only the deepest level's error text is returned, so a level that already
					// exists does not stop creation of the deeper levels. A path with no '/'
					// creates nothing and returns "".
					result = CreateProject(tempProjPath, folders[i], comment);
					tempProjPath = tempProjPath + "/" + folders[i];
				}

				return result;
			}
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}

		}


		/// <summary>
		/// Create a new project
		/// </summary>
		/// <param name="Parent">The project to create the new project in</param>
		/// <param name="ProjectName">New project name</param>
		/// <param name="Comment">Project addition comment</param>
		/// <returns>String description of exception or empty string</returns>
		public string CreateProject(string Parent, string ProjectName, string Comment)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(Parent, false);
				// Parent must already exist. The recursive overload above relies on this, creating
				// one level per call from the top down.
				VSS_Item.NewSubproject(ProjectName, Comment);
			}
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}
			//Return success
			return "";
		}

		/// <summary>
		/// Delete/Destroy a file in SourceSafe
		/// </summary>
		/// <param name="ItemToDelete">File to delete/destroy</param>
		/// <param name="Destroy">Specifies if file is permanently destroyed or not</param>
		/// <returns>String description of exception or empty string</returns>
		public string DeleteItem(string ItemToDelete, bool Destroy)
		{
			// Stays false if IsItemDeleted fails or the item is not found, so the lookup below
			// then targets the live item.
			bool Deleted = false;
			try
			{
				//Initially false. 
				//Users will want to destroy files, not items that are already deleted
				IsItemDeleted(ItemToDelete, ref Deleted);

				//Setup item for delete/destroy
				SourceSafeTypeLib.IVSSItem VSS_Item = VSS_Database.get_VSSItem(ItemToDelete, Deleted);

				//Delete/destroy item
				if (!Destroy)
				{
					//Mark as deleted
					VSS_Item.Deleted = true;
				}
				else
				{
					//Actually remove file
					VSS_Item.Destroy();
				}
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Delete a user
		/// </summary>
		/// <param name="UserName">User to delete</param>
		/// <returns>String description of exception or empty string</returns>
		public string DeleteUser(string UserName)
		{
			try
			{
				// Deletes the account through the COM object. A name that is not found throws
				// inside get_User and comes back as text.
				SourceSafeTypeLib.IVSSUser User = VSS_Database.get_User(UserName);
				User.Delete();
				//**User has been deleted**
			}
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}
			//Return success
			return "";
		}
			
		/// <summary>
		/// Compare a file in the database with a local copy to see if they differ
		/// </summary>
		/// <param name="VSSItemToDiff">Project/file name</param>
		/// <param name="LocalItemToDiff">Path to local file</param>
		/// <param name="ItemsDiff">True = They differ; False = Same</param>
		/// <returns>String description of exception or empty string</returns>
		public string DoItemsDiffer(string VSSItemToDiff, string LocalItemToDiff, ref bool ItemsDiff)
		{
			try
			{
				//Get item
				SourceSafeTypeLib.IVSSItem VSS_Item = VSS_Database.get_VSSItem(VSSItemToDiff, false);
				// Compares the database copy against the local file at LocalItemToDiff. A missing
				// local path makes the call throw.
				ItemsDiff = VSS_Item.get_IsDifferent(LocalItemToDiff);
				//**Item differences have been found**
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Enable project security in the database
		/// </summary>
		/// <param name="Enable">True = Enable; False = Disable</param>
		/// <returns>String description of exception or empty string</returns>
		public string EnabledProjectRights(bool Enable)
		{
			try
			{
				VSS_Database.ProjectRightsEnabled = Enable;
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// For a specific user, find out where a file was checked out to
		/// </summary>
		/// <param name="ItemPath">Project/file name</param>
		/// <param name="UserName">User to get info for</param>
		/// <param name="CheckOutPath">Local PC path file was checked out to</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetCheckOutFolder(string ItemPath, string UserName, ref string CheckOutPath)
		{
			//Prepare the var for the return
			CheckOutPath = "";

			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemPath, false);

				//See if this is in a collection because it is checked out by more
				//than one user
				foreach (SourceSafeTypeLib.VSSCheckout Out in VSS_Item.Checkouts)
				{
					//Is this our user
					if(Out.Username.ToUpper() == UserName.ToUpper())
					{	
						//Return Check Out Path as this is the only one we are interested in	
						CheckOutPath = Out.LocalSpec;
						break;	//exit foreach
					}
				}
	
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// get info on checked out files
		/// </summary>
		/// <param name="CheckOutData">Users who have the file are are an array cell</param>
		/// <param name="FilePath">Project to get list of checked out files for</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetCheckOutInfo(out string[,] CheckOutData, string FilePath)
		{
			int CheckoutUsers;

			// This lookup is outside the try, so a bad path throws to the caller instead of coming
			// back as text. The same holds in GetDeletedItems, GetHistory and GetLinksInfo.
			SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(FilePath, false);

			// Rows are sized from this count before the second enumeration. If the checkouts
			// change between the two enumerations, the row index can run past the array and the
			// error comes back as text.
			CheckoutUsers = VSS_Item.Checkouts.Count;
			//Store results in an array
			CheckOutData = new string[CheckoutUsers,8];

			try 
			{
				int row = 0;
				//Find these users/dates
				foreach (SourceSafeTypeLib.VSSCheckout VSS_Checkout in VSS_Item.Checkouts)
				{	
					//0 = Username
					CheckOutData[row,0] = VSS_Checkout.Username;
					//1 = User's check out date
					CheckOutData[row,1] = VSS_Checkout.Date.ToString();
					//2 = User's check out version
					CheckOutData[row,2] = VSS_Checkout.VersionNumber.ToString();
					//3 = User's machine name
					CheckOutData[row,3] = VSS_Checkout.Machine;
					//4 = User's local file path (checked out to)
					CheckOutData[row,4] = VSS_Checkout.LocalSpec;
					//5 = Parent directory
					if(VSS_Item.Parent.Name == "") 
						CheckOutData[row,5] = proj_Root; 
					else 
						CheckOutData[row,5] = VSS_Item.Parent.Name;
					//6 = User's check out comment
					CheckOutData[row,6] = VSS_Checkout.Comment;
					//7 = File name without path
					CheckOutData[row,7] = VSS_Item.Name;
					// Every row repeats the same parent (column 5) and file name (column 7). Only
					// the checkout fields vary from row to row.
					row += 1;
				}
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Determine if a file is checked out
		/// </summary>
		/// <param name="FilePath">Project/file to check</param>
		/// <param name="CheckOutStatus">Check out value = See VSSItemState class</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetCheckOutState(string FilePath, ref int CheckOutStatus)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(FilePath, false);
				//See comments further down on VSSItemState class for why 3 is returned
				//instead of the expected 1 or 2
				CheckOutStatus = VSS_Item.IsCheckedOut;
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Return details on the specified project/file in the database
		/// </summary>
		/// <param name="ProjectPath">Project/file name</param>
		/// <param name="Version">Specify an extremely high number for the latest revision</param>
		/// <param name="Deleted">True = File has been deleted; False = File is not deleted</param>
		/// <param name="data">Data that is returned to caller</param>
		/// <param name="tempFolder">For internal use only</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetItemData(string ProjectPath, int Version, bool Deleted, ref string[] data, string tempFolder)
		{
			// The layout of data matches one row of GetChildren: 0 name, 1 type, 2 version, 3
			// checkout status, 4–7 first checkout, 9 and 10 "0", 11 parent path.
			SourceSafeTypeLib.VSSItem VSS_Item;
			int i;
			 
			try
			{
				// get the required item .
				VSS_Item = VSS_Database.get_VSSItem(ProjectPath, Deleted);

				// Allocate a string array to hold the item properties
				data = new string[12];

				i = 0;
				// 0 = Item name without path
				data[i] = VSS_Item.Name;
				i++;
				// 1 = Item type, ie File or Project
				data[i] = VSS_Item.Type.ToString();
				i++;
				// 2 = Version number
				data[i] = VSS_Item.VersionNumber.ToString();
				i++;

				// Get the item check out state only if file
				if (VSS_Item.Type == (int)SourceSafeTypeLib.VSSItemType.VSSITEM_FILE)
				{
					// 3 = 0 - not checked out, 1 - checked out by another user, 2 - Checked out to the current user
					// see ide for possible definitions.
					// (There is a bug that reports checked out as 3 )
					data[i] = VSS_Item.IsCheckedOut.ToString();
					i++;

					// lets do all this again is one of the users has it ?as exclusive!
					if (data[i] != "0")
					{
						// Only the first checkout is read, because of the break below. Slots 4–7
						// get its local path, comment, user and a multi flag: "1" when more than
						// one user has the file out, "0" otherwise.
						foreach (SourceSafeTypeLib.VSSCheckout VSS_Checkout in VSS_Item.Checkouts)
						{	
							// spec to place the file.
							data[i] = VSS_Checkout.LocalSpec;
							i++;

							// comments
							data[i] = VSS_Checkout.Comment;
							i++;

							// User?
							if (VSS_Item.Checkouts.Count > 1) // Multiple users
							{
								// my user has the multi checked out file
								if (VSS_Item.IsCheckedOut == new GarteRen.GarteRen().FlagCheckedOutMe())
									data[i] = VSS_Database.Username + "...";
								else
									data[i] = VSS_Checkout.Username + "...";
								i++;
								// size
								data[i] = "1";
							}
							else // exclusive checkout
							{
								// Its mine!
								data[i] = VSS_Checkout.Username;
								i++;
								// -2 is the non multiple checkout error.
								data[i] = "0";
							}
							i++;

							break; // just grab the first as there is only one.
						}
					}

					// The index is reset to a fixed position whether or not the checkout block
					// ran, so slot 9 is always written even when slots 4–7 were skipped.
					i = 8;
					i++;

					// 9
					data[i] = "0";
					i++;
				}
				// Reset to 10 so projects and files both put the pinned value in slot 10 and the
				// parent in slot 11.
				i = 10;
				//10 Pinned value
				data[i] = "0";
				i++;
				//11 Item's parent = PARENT NAME/ -> ("$/" for the root)
				
				data[i] = getFullPath(VSS_Item);
	
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}
			//Return success
			return "";
		}


		/// <summary>
		/// Resize the local checked out files array
		/// </summary>
		/// <param name="Child">File that has been checked out to the user</param>
		private void ResizeCheckOutFiles(string[,] Child)
		{
			//Re-dim this array and keep whats in the array
			int currBound = checkedOutFiles.GetUpperBound(0);
			// 12 columns to match the GetChildren row layout. Child must have at least 12 columns
			// in row 0, or the copy below throws.
			string[,] temp = new string[currBound+2,12];
			for(int i = 0; i <= currBound; i ++)
				for(int j = 0; j < 12; j ++)
					temp[i,j] = checkedOutFiles[i,j];
			//Late bind string to temp
			for(int j = 0; j < 12; j ++)
				temp[currBound+1,j] = Child[0,j];
			checkedOutFiles = temp;
		}

		/// <summary>
		/// Joins a project path and a child name with exactly one '/'. For example, ("$/A", "B")
		/// gives "$/A/B", and ("$/", "B") gives "$/B". An empty PartA throws at the Substring call.
		/// </summary>
		private string projectPathBuild(string PartA, string PartB)
		{
			string returnPath = string.Empty;

			if(PartA.Substring(PartA.Length-1,1) != "/")
			{
				returnPath = PartA +"/"+ PartB;
			}
			else
			{
				returnPath = PartA + PartB;
			}

			return returnPath;
		}

		/// <summary>
		/// Provides public access to the internalGetCheckedOutFiles method
		/// </summary>
		/// <param name="ProjectPath">Project path (e.g. $/SERVER/CI_APP)</param>
		/// <param name="Children">Project items</param>
		/// <param name="tempFolder">The temporary folder path</param>
		/// <param name="UserName">User to get list for</param>
		/// <param name="showHiddenFiles">Also show hidden files(*.db3 and *.xml)</param>
		/// <returns>Success/Failure message</returns>
        public string GetCheckedOutFiles(string ProjectPath, ref string[,] Children, string tempFolder, string UserName, bool showHiddenFiles)
        {
            // Each search starts from the empty first row again.
            checkedOutFiles = new string[1,12];
            // UserName is accepted but not passed on. The recursive search always uses the
            // logged-in user, since status "2" means checked out to the current user.
            return internalGetCheckedOutFiles(ProjectPath, false, ref Children, false, tempFolder, true, showHiddenFiles);

        }		

		/// <summary>
		/// Sub class to find checked out files in the supplied project 
		/// and its subprojects
		/// </summary>
		/// <param name="ProjectPath">Project path (e.g. $/SERVER/CI_APP)</param>
		/// <param name="ProjectDeleted">True = Project is deleted; False = Not deleted</param>
		/// <param name="Children">Project items</param>
		/// <param name="IncludeDeleted">Include deleted projects in list</param>
		/// <param name="tempFolder">For internal use only</param>
		/// <param name="FindMaster">Fetch the items of the project first</param>
		/// <param name="ShowHiddenFiles">Also show hidden files (*.db3)</param>
		/// <returns>Success or failure message</returns>
		private string internalGetCheckedOutFiles(string ProjectPath, bool ProjectDeleted, ref string[,] Children, bool IncludeDeleted, string tempFolder, bool FindMaster, bool ShowHiddenFiles)
		{ 
			// get all the objects in the project or if file the file itself.
			if (FindMaster)
			{
			    // Only the top call fetches its own children. Recursive calls receive children
			    // that were already fetched.
			    string result = GetChildren(ProjectPath, ProjectDeleted, out Children, IncludeDeleted, tempFolder, false, true); 
			    if (result != "")
			        return result;
			}

			for (int i = 0; i <= Children.GetUpperBound(0); i ++)
			{
				// Column 1 is the item type as text, where "0" is a project. For a project, column
				// 11 holds the parent path that the child path is built from.
				if (Children[i,1] == "0") // Its a project so call recursively
				{
					// for building the project path correctly
					string[,] tempChildren;
					string tempProjectPath = projectPathBuild(Children[i,11], Children[i,0]);
					GetChildren(tempProjectPath, false, out tempChildren, false, tempFolder, false, true); 
					//recursively call sub tree
					internalGetCheckedOutFiles(tempProjectPath, false, ref tempChildren, false, tempFolder, false, ShowHiddenFiles);
				}

				// Its a file, is it checked out?
				if (Children[i,3] == "2") // yes!
				{
					//Re-dimension this array to hold each item that is checked out
					string[,] tempArr = new string[1,12];
					for (int a = 0; a < 12; a ++)
						tempArr[0,a] = Children[i,a];
					ResizeCheckOutFiles(tempArr);
				}
			}

			// Children is replaced with the whole accumulated field, including the empty first
			// row, at every level of recursion.
			Children = checkedOutFiles;
			return "";
		}

		/// <summary>
		/// Internal only verifies that the user attempting to get files has access
		/// </summary>
		/// <param name="user">Username</param>
		/// <returns>The user's read only flag</returns>
		private Boolean internalVerifyUserHasAccess(string user)
		{
			Boolean readOnly = false;
            IsUserReadOnly(user,ref readOnly);

			return readOnly;
		}

		/// <summary>
		/// Get all items in the specified project
		/// </summary>
		/// <param name="ProjectPath">Project path (e.g. $/SERVER/CI_APP)</param>
		/// <param name="ProjectDeleted">True = Project is deleted; False = Not deleted</param>
		/// <param name="Children">File/Project items</param>
		/// <param name="IncludeDeleted">Include deleted projects in list</param>
		/// <param name="tempFolder">For internal use only</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetChildren(string ProjectPath, bool ProjectDeleted, out string[,] Children, bool IncludeDeleted, string tempFolder, bool includeDate, bool cachedRecords)
		{ 
			// Children starts as a 0-row array, so a failed lookup still hands back a usable empty
			// result.
			int recordsize = 0;
			Children = new string[recordsize,12];

			//Get the username
			string tempStr = null;
			// tempStr and foundUser are set but not used afterwards. The block below always runs.
			GetUserName(ref tempStr);
			//If no one is found - exit
			bool foundUser = true;
			//Use locals
			int cnt;
			//Check user is valid
			if(foundUser)
			{
				try
				{
					// get the required project first .
					SourceSafeTypeLib.VSSItem VSS_Project;
					VSS_Project = VSS_Database.get_VSSItem(ProjectPath, ProjectDeleted);

					// How many child objects?
					recordsize = VSS_Project.get_Items(IncludeDeleted).Count;
					cnt = 0;

					//Get them all
					Children = new string[recordsize,12];
					// From here on, recordsize is reused as the column index within the current
					// row. It is reset to 0 at the end of each row.
					recordsize = 0;

					//Get all one at a time.
					SourceSafeTypeLib.IVSSItems child_items = VSS_Project.get_Items(IncludeDeleted);
					string cachedPath = tempFolder + "\\" + VSS_Project.Name;
					foreach (SourceSafeTypeLib.VSSItem VSS_Item in child_items)
					{
						Children[cnt,recordsize] = VSS_Item.Name;
						recordsize++;
						Children[cnt,recordsize] = VSS_Item.Type.ToString();
						recordsize++;
						Children[cnt,recordsize] = VSS_Item.VersionNumber.ToString();
						recordsize++;

						// Type 1 is a file. Only files get checkout data (columns 3–9) and the
						// pinned check (column 10).
						if (VSS_Item.Type == (int)SourceSafeTypeLib.VSSItemType.VSSITEM_FILE)
						{
							Children[cnt,recordsize] = VSS_Item.IsCheckedOut.ToString();
							recordsize++;

							// lets do all this again is one of the users has it ?as exclusive!
							if (Children[cnt,recordsize] != "0")
							{
								// Only the first checkout is used. Columns 4–7 hold its local
								// path, comment, owner, and a multi flag ("1" for several users,
								// "0" for one).
								foreach (SourceSafeTypeLib.VSSCheckout VSS_Checkout in VSS_Item.Checkouts)
								{	
									// spec to place the file.
									Children[cnt,recordsize] = VSS_Checkout.LocalSpec;
									recordsize++;

									// comments
									Children[cnt,recordsize] = VSS_Checkout.Comment;
									recordsize++;		

									// User?
									if (VSS_Item.Checkouts.Count > 1) // Multiple users
									{
										// my user has the multi checked out file
										if (VSS_Item.IsCheckedOut == new GarteRen.GarteRen().FlagCheckedOutMe())
											Children[cnt,recordsize] = VSS_Database.Username + "...";
										else
											Children[cnt,recordsize] = VSS_Checkout.Username + "...";
										recordsize++;
										// size
										Children[cnt,recordsize] = "1";
									}
									else // exclusive checkout
									{
										// Its mine!
										Children[cnt,recordsize] = VSS_Checkout.Username;
										recordsize++;
										// -2 is the non multiple checkout error.
										Children[cnt,recordsize] = "0";
									}
									recordsize++;

									break; // just grab the first as there is only one.
								}
							}
						
							// Jumps to the fixed date column, whether or not columns 4–7 were
							// written.
							recordsize = 8;
							//8 Last checked out date
							if(!includeDate) Children[cnt,recordsize] = "";
							recordsize++;

							// 9
							Children[cnt,recordsize] = "0";
							recordsize++;
							
							// Column 10 defaults to "" and becomes "PINNED" only when the check
							// below fires.
							recordsize = 10;
							// 10 pinned version
							Children[cnt,recordsize] = "";

							int numVersions = 0;
							bool foundLast = false;
							
							// The pinned check runs only for files with no checkouts.
							if(VSS_Item.Checkouts.Count <= 0)
							{	
								// Walks the history newest first. Label entries are not counted as
								// versions. Once the count of non-label entries exceeds the item's
								// VersionNumber, the row is marked PINNED. For example, with
								// VersionNumber 3 and five check-in entries, the 4th entry makes
								// the count 4 > 3, which marks it.
								foreach (SourceSafeTypeLib.VSSVersion VSS_Version in VSS_Item.get_Versions(0)) 
								{
									if(!foundLast)
									{							
										numVersions++;
						
										if(VSS_Version.Action.ToLower().StartsWith("labeled"))
										{
											numVersions--;
										}
										else if(numVersions > VSS_Item.VersionNumber)
										{
											Children[cnt,recordsize] = "PINNED";
											foundLast = true;
										}
									}
								}					
							}
							numVersions = 0;
						}

						// Projects skip the file block, so the index is set explicitly here to
						// reach column 11.
						recordsize = 10;
						recordsize++;
						// 11 parent path ("$/" for the root's children)
						Children[cnt,recordsize] = getFullPath(VSS_Project);
						recordsize = 0;
						cnt ++;
					}	
				//Delete main directory recursively
				clearFolder( cachedPath, false );
				}
				//If an exception occurred return it to the caller
				catch (Exception ex)
				{
					return ex.ToString();
				}
			}
			return "";
		}

		// Get entire project path... for building a fully qualified path when
		// placing files locaally. Usually for checking out.

		/// <summary>
		/// For internal use only - Get the full path of the item passed
		/// </summary>
		/// <param name="VSS_Item">SourceSafe item</param>
		/// <returns>Path of the item</returns>
		private string getFullPath(VSSItem VSS_Item)
		{
			// Projects return their Spec directly. Files are walked upward through their parents,
			// prepending each parent's name, until the root "$/" is reached.
			string FullPath = "";

			//If it's a project - return the project's spec
			if(VSS_Item.Type != (int)SourceSafeTypeLib.VSSItemType.VSSITEM_FILE) 
				return VSS_Item.Spec ;

			// Loop to the root project.
			do 
			{
				// If the project is already the further up - the root - then don't go any higher
				if(VSS_Item.Spec.Equals(proj_Root))
				{
					// The root's spec is prepended once in place of the "/" that the step below
					// added for the root's empty name, and nulling the item ends the loop.
					FullPath = VSS_Item.Spec + FullPath.Substring(1);
					VSS_Item = null;
				}
				else
				{
					// Each step adds the parent's Name followed by "/", so the path is built from
					// the innermost level outward.
					FullPath = VSS_Item.Parent.Name + "/" + FullPath;
					VSS_Item = VSS_Item.Parent ;
				}
			}
			while( VSS_Item != null);

			// The result always ends with "/" ("$/A/", or "$/" in the root), so callers can
			// append a file name directly.
			return FullPath;
		}


		/// <summary>
		/// Get the current project specified in the database
		/// </summary>
		public string GetCurrentProject()
		{
			// Not wrapped in try, so an unopened database throws to the caller.
			return VSS_Database.CurrentProject;
		}

		/// <summary>
		/// Get the database name
		/// </summary>
		/// <param name="DataBaseName">Database name returned</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetDatabaseName(ref string DataBaseName)
		{
			try
			{
				DataBaseName = VSS_Database.DatabaseName;
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get default project rights
		/// </summary>
		/// <param name="Rights">Default project rights</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetDefaultUserRights(ref int Rights)
		{
			try
			{
				Rights = VSS_Database.DefaultProjectRights;
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get all deleted items in the specified project
		/// </summary>
		/// <param name="DeletedItems">All deleted items found</param>
		/// <param name="ProjectPath">Project to look in</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetDeletedItems(out string[,] DeletedItems, string ProjectPath)
		{
			int ArraySize = 0;
			// This runs outside the try, so a lookup failure or COM error while counting throws to
			// the caller.
			SourceSafeTypeLib.VSSItem VSS_Project = VSS_Database.get_VSSItem(ProjectPath, false);
			// Passing true includes deleted items. The Deleted test then keeps only those, so live
			// items never appear in the result.
			foreach (SourceSafeTypeLib.VSSItem VSS_Item in VSS_Project.get_Items(true))
			{
				if (VSS_Item.Deleted) // yes
				{
					ArraySize++;
				}
			}
			
			//re-dim Array to hold all deleted items
			DeletedItems = new string[ArraySize,2];
			int i;
			try 
			{
				//Get all deleted items
				i = 0;
				foreach (SourceSafeTypeLib.VSSItem VSS_Item in VSS_Project.get_Items(true))
				{
					if (VSS_Item.Deleted) 
					{
						DeletedItems[i,0] = VSS_Item.Name;
						// Column 1 is the item type as text, matching the type column used in
						// GetChildren.
						DeletedItems[i,1] = VSS_Item.Type.ToString();
						i ++;
					}
				}
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get details of when a file was put onto the database
		/// </summary>
		/// <param name="VSS_File">File to get date for</param>
		/// <param name="FileDate">Date the file was put on the database</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetFileDate(SourceSafeTypeLib.VSSItem VSS_File, ref string FileDate)
		{
			bool FirstVersion;
			try 
			{
				FirstVersion = false;
				// History is enumerated newest first, so the first entry read is the latest
				// change. FileDate is left as passed in if there is no history.
				foreach (SourceSafeTypeLib.VSSVersion VSS_Version in VSS_File.get_Versions(0)) // all version history
				{
					//Yep - this does look wrong - but it's not! The first version found
					//is the last version put on the database. 
					if(!FirstVersion) FileDate = VSS_Version.Date.ToString();
					FirstVersion = true;
				}
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get History of a project/file in the database
		/// </summary>
		/// <param name="ItemData">Description/Comment for every entry the file has in the database</param>
		/// <param name="ItemPath">Project/file name</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetHistory(out string[,] ItemData, string ItemPath, int Flags)
		{
			int recordsize = 0;
			SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemPath, false);
			// This counting pass only sizes the array. The foreach's cast makes a non-version
			// entry throw here, outside the try.
			foreach (SourceSafeTypeLib.VSSVersion version in VSS_Item.get_Versions(Flags))
			{
				recordsize ++;
			}
			// Columns: 0 version, 1 user, 2 date, 3 action, 4 label, 5 label comment, 6 item name,
			// 7 comment, 8 item spec.
			ItemData = new string[recordsize,9];
			//Use locals
			//Set locals other than COM objects
			int cnt = 0;
			try 
			{
				cnt = 0;
				//Make Item versions avaialble
				foreach (SourceSafeTypeLib.VSSVersion VSS_Version in VSS_Item.get_Versions(Flags)) // all version histories
				{
					ItemData[cnt,3] = VSS_Version.Action;
					ItemData[cnt,0] = VSS_Version.VersionNumber.ToString();
					ItemData[cnt,1] = VSS_Version.Username;
					ItemData[cnt,2] = VSS_Version.Date.ToString();
					ItemData[cnt,4] = VSS_Version.Label;
					ItemData[cnt,5] = VSS_Version.LabelComment;
					ItemData[cnt,6] = VSS_Item.Name;
					ItemData[cnt,7] = VSS_Version.Comment;
					ItemData[cnt,8] = VSS_Item.Spec;
					cnt ++;
				}
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get item specified from database
		/// </summary>
		/// <param name="ItemToGet">Project/File</param>
		/// <param name="GetPath">Local PC path to retrieve to</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetItem(string ItemToGet, ref string GetPath, int Flags)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemToGet, false);
				// GetPath is passed by ref, and the COM call can write back the path it actually
				// used.
				VSS_Item.Get(ref GetPath, Flags);
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Calling function for the GetItemsRecursively - Get the all the items under the
		/// specified project.
		/// </summary>
		/// <param name="ItemToGet">Project/File</param>
		/// <param name="GetPath">Local PC path to retrieve to</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetProjectItemRec(string ItemToGet, ref string GetPath, int Flags)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemToGet, false);
				// The recursive fetch always gets the latest versions. Flags is not passed on, and
				// GetPath is not changed.
				GetItemsRecursively(VSS_Item,GetPath);
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
			
		}

		/// <summary>
		/// Gets all the items (all the sub-projects and files again) that exist within a 
		/// given project which is also passed.
		/// </summary>
		/// <param name="vssItem">Project/File</param>
		/// <param name="targetDirectory">Local PC path to retrieve to</param>
		private void GetItemsRecursively(SourceSafeTypeLib.VSSItem vssItem, string targetDirectory)
		{
			// Each level adds one backslash and the child name. For example, "C:\w" plus project
			// "A" gives "C:\w\A\".
			string localFolder = targetDirectory + @"\";
			// Creates local folder on the target directory if it does not exist
			if (!Directory.Exists(targetDirectory))
				Directory.CreateDirectory(targetDirectory);
			// Get all the latest version from the sourcesafe
			int versionToGet = 0;
			string localFilePath = string.Empty;
			if (vssItem.Type == (int)SourceSafeTypeLib.VSSItemType.VSSITEM_FILE)
			{
				localFilePath = localFolder + vssItem.Name;
				vssItem.Get (ref localFilePath , versionToGet);
			}
			else// it is a project, so loop to get all the files and sub-projects
			{
				foreach (SourceSafeTypeLib.VSSItem item in vssItem.get_Items(false))    
				{
					// Type 0 is a project and is recursed into. Any other type is fetched as a
					// file into the current folder.
					if (item.Type == (int)SourceSafeTypeLib.VSSItemType.VSSITEM_PROJECT)
					{ 
						//recursive call with project item and new local folder to GetItemsRecursively. 
						GetItemsRecursively(item, localFolder + item.Name); 
					}
					else // it is a file
					{
						localFilePath = localFolder + item.Name;
						item.Get (ref localFilePath, versionToGet);
					}
				}
			}
		}

		/// <summary>
		/// Retrieve details of the latest item in SourceSafe including Comment,
		/// Label, Date or version number
		/// </summary>
		/// <param name="ItemData">Information found passed to caller</param>
		/// <param name="ItemPath">Project/File</param>
		/// <param name="WhatToFind">LATEST_COMMENT|LATEST_LABEL|LATEST_VERSIONNUMBER|
		/// LATEST_DATE|LATEST_LABELCOMMENT</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetLatestVersionInfo(out string[] ItemData, string ItemPath, int WhatToFind)
		{
			// Only the first version that qualifies is taken. Because history runs newest first,
			// that is the most recent one.
			bool FirstTime = false;
			// Three slots: the found value, its version number, and its date. Date and
			// VersionNumber fill only slot 0, and nothing is found for them when the history is
			// empty.
			ItemData = new string[3];
			try 
			{
				SourceSafeTypeLib.VSSItem VSS_Item;
				VSS_Item = VSS_Database.get_VSSItem(ItemPath, false);

				//Get Item
				foreach (SourceSafeTypeLib.VSSVersion VSS_Version in VSS_Item.get_Versions(0)) // all version
				{
					switch ((Latest)WhatToFind)
					{
						//version comment
						case Latest.Comment:
							// Versions with an empty comment are skipped, so the first check-in
							// that has a comment is returned.
							if ((FirstTime == false) && (VSS_Version.Comment.Length > 0))
							{
								FirstTime = true;
								//Return comment
								ItemData[0] = VSS_Version.Comment;
								//Return version number
								ItemData[1] = VSS_Version.VersionNumber.ToString();
								//Return check in date/time
								ItemData[2] = VSS_Version.Date.ToString();
							}
							break;
						//version label
						case Latest.Label:
							if ((FirstTime == false) && (VSS_Version.Label.Length > 0))
							{
								FirstTime = true;
								//Return label
								ItemData[0] = VSS_Version.Label;
								//Return version number
								ItemData[1] = VSS_Version.VersionNumber.ToString();
								//Return check in date/time
								ItemData[2] = VSS_Version.Date.ToString();
							}
							break;
						//version date
						case Latest.Date:
							if (FirstTime == false)
							{
								//Return date version created
								ItemData[0] = VSS_Version.Date.ToString();
								FirstTime = true;
							}
							break;
						//version label comment
						case Latest.LabelComment:
							if ((FirstTime == false) && (VSS_Version.LabelComment.Length > 0))
							{
								FirstTime = true;
								//Return label comment
								ItemData[0] = VSS_Version.LabelComment;
								//Return version number
								ItemData[1] = VSS_Version.VersionNumber.ToString();
								//Return check in date/time
								ItemData[2] = VSS_Version.Date.ToString();
							}
							break;
						//version number
						case Latest.VersionNumber:
							if (FirstTime == false)
							{
								//Return version number
								ItemData[0] = VSS_Item.VersionNumber.ToString();
								FirstTime = true;
							}
							break;
					}
				}
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get details of all links to a specified project/file
		/// </summary>
		/// <param name="LinksData">All links found matching FilePath/ProjectPath</param>
		/// <param name="FilePath">Project/file</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetLinksInfo(out string[] LinksData, string FilePath)
		{
			int TotalLinks;
			int Link;

			SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(FilePath, false);

			TotalLinks = VSS_Item.Links.Count; //Re-dim array to hold all these links
			// Sized from Links.Count, and each entry is a project spec that holds a share of this
			// item.
			LinksData = new string[TotalLinks];
			try 
			{
				//Get all links
				Link = 0;
				foreach (SourceSafeTypeLib.VSSItem VSS_Link in VSS_Item.Links)
				{	
					// Reads the parent's Spec, not the item's own, so each entry names a project
					// the item appears in.
					LinksData[Link] = VSS_Link.Parent.Spec;
					Link += 1;
				}
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get the SourceSafe ini path
		/// </summary>
		public string GetSrcSafeINIPath()
		{
			return VSS_Database.SrcSafeIni;
		}

		/// <summary>
		/// Get a total of users that have an account for the SourceSafe database
		/// </summary>
		public int GetUserCount()
		{	//including Guest
			// Not wrapped in try, so an unopened database throws to the caller.
			return VSS_Database.Users.Count;
		}

		/// <summary>
		/// Get all user lists with rights associated of SourceSafe database
		/// </summary>
		/// <param name="UserData">List of users and their rights</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetUserData(out string[,] UserData)
		{
			int cnt = 0;
			int UserCount = 0;
			UserCount = VSS_Database.Users.Count;
			// Column 1 is the text form of a bool, such as "True" or "False".
			UserData = new string[UserCount,2]; //0 = name, 1 = read only flag
			try 
			{
				foreach (SourceSafeTypeLib.VSSUser VSS_User in VSS_Database.Users)
				{
					UserData[cnt,0] = VSS_User.Name;
					UserData[cnt,1] = VSS_User.ReadOnly.ToString();
					cnt ++;
				}
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Return user logged into SourceSafe
		/// </summary>
		/// <param name="UserName">SourceSafe user name</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetUserName(ref string UserName)
		{
			try
			{
				UserName = VSS_Database.Username;
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Return the user's password
		/// </summary>
		/// <param name="UsersPassword">Users password</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetUserPassword(ref string UsersPassword)
		{
			try
			{
				// Returns only what OpenDB stored, not anything read from the database. It is null
				// before OpenDB succeeds.
				UsersPassword = CurrentPassword;
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get a users access rights to a specified project
		/// </summary>
		/// <param name="ProjectPath">Project</param>
		/// <param name="UserName">User to check</param>
		/// <param name="Rights">Project level rights of the specified user</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetUserRights(string ProjectPath, string UserName, ref int Rights)
		{
			try
			{
				SourceSafeTypeLib.VSSUser VSS_User = VSS_Database.get_User(UserName);
				Rights = VSS_User.get_ProjectRights(ProjectPath);
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get an item based on its version label
		/// Files only
		/// </summary>
		/// <param name="ItemPath">Project/file</param>
		/// <param name="Label">Label, e.g.build1.234</param>
		/// <param name="LocalPath">Local path to retreieve file to</param>
		/// <param name="Flags">See VSSItemFlags</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetVersionByLabel(string ItemPath, string Label, string LocalPath, int Flags, bool recursive)
		{	
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemPath, false);
				// The label is looked up on ItemPath itself. Sub-projects are then fetched
				// separately, by label, when recursive is set.
				SourceSafeTypeLib.VSSItem VSS_VersionItem = VSS_Item.get_Version(Label);
				VSS_VersionItem.Get(ref LocalPath, Flags);	

				if(recursive)
				{
					foreach (SourceSafeTypeLib.VSSItem subItem in VSS_Item.get_Items(false))   
					{
						// Only non-file items recurse. Files in the project are covered by the
						// project-level Get above.
						if (subItem.Type != (int)SourceSafeTypeLib.VSSItemType.VSSITEM_FILE) 
						{
							//recursive call with project item and new local folder to GetVersionByLabel. 
							string result = GetVersionByLabel(subItem.Spec, Label, LocalPath + "\\" + subItem.Spec.Substring(subItem.Spec.LastIndexOf("/"))  , Flags, recursive);
							if (result != "")
								return result;
						}
					}
				}


			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get a previous version of an item based on its version number
		/// </summary>
		/// <param name="ItemPath">Project/file</param>
		/// <param name="VersionNumber">Version number - 1..n</param>
		/// <param name="LocalPath">Local path to retreieve file to</param>
		/// <param name="Flags">See VSSItemFlags</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetVersionByVersionNumber(string ItemPath, int VersionNumber, string LocalPath, int Flags, bool recursive)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemPath, false);
				// The same version number is requested from every sub-project in the recursion, so
				// each one must have at least that many versions.
				SourceSafeTypeLib.VSSItem VSS_VersionItem = VSS_Item.get_Version(VersionNumber);
				VSS_VersionItem.Get(ref LocalPath, Flags);
			

				if(recursive)
				{
					foreach (SourceSafeTypeLib.VSSItem subItem in VSS_Item.get_Items(false))   
					{
						if (subItem.Type != (int)SourceSafeTypeLib.VSSItemType.VSSITEM_FILE) 
						{
							//recursive call with project item and new local folder to GetVersionByVersionNumber. 
							GetVersionByVersionNumber(subItem.Spec, VersionNumber, LocalPath + "\\" + subItem.Spec.Substring(subItem.Spec.LastIndexOf("/")), Flags ,recursive); 
						}
					}
				}

			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Get the working folder associated with the specified project
		/// </summary>
		/// <param name="ProjectPath">Project to get working folder for</param>
		/// <param name="WorkingFolder">Working folder of the specified project</param>
		/// <param name="Deleted">True = Project is deleted; False = Not deleted</param>
		/// <returns>String description of exception or empty string</returns>
		public string GetWorkingFolder(string ProjectPath, ref string WorkingFolder, bool Deleted)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ProjectPath, Deleted);
				// LocalSpec is the working folder the database holds for this item. It can be an
				// empty string when none is set.
				WorkingFolder = VSS_Item.LocalSpec; 
				return "";
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
		}

		/// <summary>
		/// Checks if the specified project contains any sub-projects
		/// </summary>
		/// <param name="Children">Sub-projects found</param>
		/// <param name="ProjectPath">Project to find</param>
		/// <param name="ItemIsDeleted">True = Item is deleted; False = Not deleted</param>
		/// <param name="IncludeDeleted">Include deleted projects in list returned</param>
		/// <returns>String description of exception or empty string</returns>
		public string HasSubProject(out string[,] Children, string ProjectPath, bool ItemIsDeleted, bool IncludeDeleted)
		{
			// Starts as an empty 0x0 array, so callers get an empty result on error.
			Children = new string[0,0];
			SourceSafeTypeLib.IVSSItems VSS_Items;
			SourceSafeTypeLib.VSSItem VSS_Item;
			try 
			{
				// Two passes over the same collection, one to count projects and one to fill.
				// Columns: 0 name, 1 deleted flag as text.
				int i = 0;
				//Find Item
				VSS_Item = VSS_Database.get_VSSItem(ProjectPath, ItemIsDeleted);
				VSS_Items = VSS_Item.get_Items(IncludeDeleted);
				//Get sub projects
				foreach (SourceSafeTypeLib.VSSItem VSS_SubItem in VSS_Items)
				{
					if(VSS_SubItem.Type == (int)SourceSafeTypeLib.VSSItemType.VSSITEM_PROJECT) 
						i ++;
				}			
				//Re-Dimension array to return number of sub projects found
				Children = new string[i,2];
				i = 0;
				//Get items
				foreach (SourceSafeTypeLib.VSSItem VSS_SubItem in VSS_Items)
				{
					if(VSS_SubItem.Type == (int)SourceSafeTypeLib.VSSItemType.VSSITEM_PROJECT) 
					{
						Children[i,0] = VSS_SubItem.Name;
						// A deleted parent marks every child "True", even children that are not
						// marked deleted themselves.
						if(VSS_SubItem.Deleted || VSS_Item.Deleted)
						{
							Children[i,1] = "True";
						}
						else
						{
							Children[i,1] = VSS_SubItem.Deleted.ToString();
						}
						i ++;
					}
				}
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Determine if a file is binary or not within the SourceSafe database
		/// </summary>
		/// <param name="FilePath">Project/file to check</param>
		/// <param name="Binary">True = File is binary; False = File is not binary</param>
		/// <returns>String description of exception or empty string</returns>
		public string IsFileBinary(string FilePath, ref bool Binary)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(FilePath, false);
				Binary = VSS_Item.Binary;
				return "";
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
		}

		/// <summary>
		/// Determine if the file in SourceSafe is checked out or nor
		/// </summary>
		/// <param name="FilePath">Project/file checking</param>
		/// <param name="CheckOutState">True = File is checked out; False = Not checked out</param>
		/// <returns>String description of exception or empty string</returns>
		public string IsFileCheckedOut(string FilePath, ref bool CheckOutState)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(FilePath, false);
				// Any status other than not-checked-out counts as checked out, including the value
				// 3 described below.
				if(VSS_Item.IsCheckedOut == (int) SourceSafeTypeLib.VSSFileStatus.VSSFILE_NOTCHECKEDOUT) 
				{	
					CheckOutState = false; 
				}
				else 
				{	
					//NOTE on VSSItemState class.
					//When of these is true we could assume they are checked out, but
					//it seems to work out that when you perform some actions on a file such
					//as renaming determining the checkout value the item is set to 3 - And both
					//checked in OR out is true. I tried to out type it, but that seems to fail 
					//so to kill possible invalid values I have asusumed that if it's 
					//not NONE - it must be checked out.
					CheckOutState = true;
				}
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Determine if the file is checked out to multiple users
		/// </summary>
		/// <param name="FilePath">Project/file to check</param>
		/// <param name="CheckedOutMultiple">True = File checked out to multiple users; False = only one user</param>
		/// <returns>String description of exception or empty string</returns>
		public string IsFileCheckedOutMultiple(string FilePath, ref bool CheckedOutMultiple)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(FilePath, false);
				// Exactly one checkout, or none, gives false.
				if(VSS_Item.Checkouts.Count > 1) 
				{	
					CheckedOutMultiple = true; 
				}
				else 
				{	
					CheckedOutMultiple = false;
				}
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Determines if the specified project/file has been deleted
		/// </summary>
		/// <param name="FilePath">Project/file to check</param>
		/// <param name="Deleted">True = File/Project has been deleted; False = Not deleted</param>
		/// <returns>String description of exception or empty string</returns>
		public string IsItemDeleted(string FilePath, ref bool Deleted)
		{
			// Deleted is set to false up front, so it stays false when the item is not found.
			Deleted = false;
			try
			{				
				// Passing true allows the lookup to reach deleted items as well as live ones.
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(FilePath, true);
				if (VSS_Item.Deleted) 
				{
					Deleted = true;
				}
				else	//File is not deleted
				{			
					Deleted = false;
				}
				return "";
			}
			
			//Something wrong occurred, return back to caller - PERL will react on it
			catch (Exception ex)
			{
				// The match is on the exact message text. A missing item returns "" with Deleted
				// false, and DeleteItem depends on this. Any other wording goes back as an error.
				if(ex.Message == "File or project not found")
				{
					//A bit harsh to report a non exisiting file/project - don't do that!
					return "";
				}
				else
					return ex.ToString();
			}
		}

		/// <summary>
		/// Determine if the file is checked in multiple projects
		/// </summary>
		/// <param name="FilePath">File to check</param>
		/// <param name="Shared">True = File is in multiple projects; False = File not shared</param>
		/// <returns>String description of exception or empty string</returns>
		public string IsItemShared(string FilePath, ref bool Shared)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(FilePath, false);
				// Links includes the item's own location, so it counts as shared only when there
				// is more than one link.
				if (VSS_Item.Links.Count > 1) 
				{
					Shared = true;
				}
				else	//no links/share found
				{			
					Shared = false;
				}
				return "";
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
		}

		/// <summary>
		/// Determines if the User has Read Only rights in the database
		/// </summary>
		/// <param name="UserName">User to check</param>
		/// <param name="ReadOnly">True = Read Only; False = Not read only</param>
		/// <returns>String description of exception or empty string</returns>
		public string IsUserReadOnly(string UserName, ref bool ReadOnly)
		{
			try
			{
				SourceSafeTypeLib.VSSUser User = VSS_Database.get_User(UserName);
				// Throws inside get_User when the name is not found, and ReadOnly is then left
				// unchanged.
				ReadOnly = User.ReadOnly;
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Check if the user is registered in SourceSafe
		/// </summary>
		/// <param name="UserName">User name</param>
		/// <param name="IsValidUser">True = User is valid; False = Not valid</param>
		/// <returns>String description of exception or empty string</returns>
		public string IsUserValid(string UserName, ref bool IsValidUser)
		{
			IsValidUser = false;
			try
			{
				//Loop through all users and see if the requested username is found
				//if not - return error
				foreach (SourceSafeTypeLib.VSSUser VSS_User in VSS_Database.Users)
				{
					//Check upper vs upper
					if(UserName.ToUpper() == VSS_User.Name.ToUpper())
					{
						IsValidUser = true;	//user authenticated
						break;	//exit foreach
					}
				}
				//Check user found
				return "";
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
		}

		/// <summary>
		/// Assign a label to an item so that this version can be referenced at a
		/// later time
		/// </summary>
		/// <param name="ItemToLabel">Project/file to label</param>
		/// <param name="Label">Label eg.BUILD101.23</param>
		/// <param name="Comment">Comment for label operation</param>
		/// <returns>String description of exception or empty string</returns>
		public string LabelItem(string ItemToLabel, string Label, string Comment)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemToLabel, false);
				VSS_Item.Label(Label, Comment);
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Move a project around on SourceSafe server
		/// </summary>
		/// <param name="SourcePath">Source project name</param>
		/// <param name="TargetPath">Target project name</param>
		/// <returns>String description of exception or empty string</returns>
		public string MoveProject(string SourcePath, string TargetPath)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_SourceItem = VSS_Database.get_VSSItem(SourcePath, false);
				SourceSafeTypeLib.VSSItem VSS_TargetItem = VSS_Database.get_VSSItem(TargetPath, false);
				// TargetPath must already exist. The source becomes a child of it.
				VSS_SourceItem.Move(VSS_TargetItem);
				return ""; 
			}
			//Something wrong occurred, return back to caller - PERL will react on it
			catch (Exception ex)
			{
				return ex.ToString();
			}
		}

		/// <summary>
		/// Open a new connection to the SourceSafe database
		/// </summary>
		/// <param name="UserName">Database user account name</param>
		/// <param name="PassWord">User password</param>
		/// <param name="Path">Network path to SourceSafe database (*.ini)</param>
		/// <returns>String description of exception or empty string</returns>
		public string OpenDB(string UserName, string PassWord, string Path)
		{
			// A new COM instance is made on every call, and any earlier one is released first.
			if (VSS_Database != null)
				disposeObject();
			VSS_Database = new SourceSafeTypeLib.VSSDatabaseClass();
			try
			{
				//Open the source safe database with the specified parameters
				//1) Path is location where SourceSAfe is installed.
				//2) UserName is the useranem of the user to log into SourceSafe.
				//3) Password is the password of the user specified for this database 0.
				VSS_Database.Open(Path,UserName,PassWord);
				//Store password for later reference by user logged in
				CurrentPassword = PassWord;
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Recover a deleted project/file
		/// </summary>
		/// <param name="ItemToRecover">Project/file to recover</param>
		/// <returns>String description of exception or empty string</returns>
		public string RecoverItem(string ItemToRecover)
		{
			try
			{
				// Passing true allows a deleted item to be found. A live item is also reached, and
				// clearing its Deleted flag then changes nothing.
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemToRecover, true);
				VSS_Item.Deleted = false;
			}
			catch (Exception ex)
			{
				//Something wrong occurred, return same
				return ex.ToString();
			}
			//Return success
			return "";
		}

		/// <summary>
		/// Remove specified rights for a user to the specified project
		/// </summary>
		/// <param name="ProjectPath">Project to remove rights</param>
		/// <param name="UserName">From user</param>
		/// <returns>String description of exception or empty string</returns>
		public string RemoveUserRights(string ProjectPath, string UserName)
		{
			try
			{
				SourceSafeTypeLib.VSSUser User = VSS_Database.get_User(UserName);
				//Assign rights so that the user can't access
				User.RemoveProjectRights(ProjectPath);
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			//**User's rights have been removed**
			return "";
		}

		/// <summary>
		/// Rename an item in the SourceSafe database
		/// </summary>
		/// <param name="ItemPath">Project/file to rename</param>
		/// <param name="NewName">Project/file new name</param>
		/// <returns>String description of exception or empty string</returns>
		public string Rename(string ItemPath, string NewName)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemPath, false);
				VSS_Item.Name = NewName;
				return ""; 
			}
			//Something wrong occurred, return back to caller - PERL will react on it
			catch (Exception ex)
			{
				return ex.ToString();
			}
		}

		/// <summary>
		/// Set the current project to be the project specified
		/// </summary>
		/// <param name="ProjectPath">Project to set as current</param>
		/// <returns>String description of exception or empty string</returns>
		public string SetCurrentProject(string ProjectPath)
		{
			try
			{
				// An invalid project path throws from the COM setter and comes back as text.
				VSS_Database.CurrentProject = ProjectPath;
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Set database DefaultProjectRights property. When new users are created this 
		/// specifies the rights set for them in project root ($/)
		/// </summary>
		/// <param name="Rights">VSSRights usually VSSRIGHTS_READ</param>
		/// <returns>String description of exception or empty string</returns>
		public string SetDefaultUserRights(int Rights)
		{
			try
			{
				VSS_Database.DefaultProjectRights = Rights;
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Set a file to be binary or text
		/// </summary>
		/// <param name="FilePath">Project/file to set</param>
		/// <param name="Binary">True = Binary; False = Text</param>
		/// <returns>String description of exception or empty string</returns>
		public string SetFileType(string FilePath, bool Binary)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(FilePath, false);
				VSS_Item.Binary = Binary;
				return ""; 
			}
			//Something wrong occurred, return back to caller - PERL will react on it
			catch (Exception ex)
			{
				return ex.ToString();
			}
		}

		/// <summary>
		/// Assign rights to a project for the specified user
		/// </summary>
		/// <param name="ProjectPath">Project to set rights of</param>
		/// <param name="UserName">User to assign rights to</param>
		/// <param name="Rights">Rights to assign</param>
		/// <returns>String description of exception or empty string</returns>
		public string SetUserRights(string ProjectPath, string UserName, int Rights)
		{
			try
			{
				SourceSafeTypeLib.VSSUser User = VSS_Database.get_User(UserName);
				User.set_ProjectRights(ProjectPath, Rights);
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Set the default working folder for the item specified
		/// </summary>
		/// <param name="ItemPath">Project/file to assign working folder default to</param>
		/// <param name="LocalFolder">Working folder to assign</param>
		/// <returns>String description of exception or empty string</returns>
		public string SetWorkingFolder(string ItemPath, string LocalFolder)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemPath, false);
				VSS_Item.LocalSpec = LocalFolder; 
			}
			//If an exception occurred return it to the caller
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Share an item within a project
		/// </summary>
		/// <param name="ShareTarget">Project to share in</param>
		/// <param name="ItemToShare">Item to share into project</param>
		/// <param name="Comment">Comment for share operation</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string ShareItem(string ShareTarget, string ItemToShare, string Comment, int Flags)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Target = VSS_Database.get_VSSItem(ShareTarget, false);
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemToShare, false);
				VSS_Target.Share(VSS_Item, Comment, Flags);
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}

		/// <summary>
		/// Undo a check out operaion - returning the file back to the database
		/// </summary>
		/// <param name="ItemToUnCheckOut">Project/file being unchecked out</param>
		/// <param name="UnCheckOutPath">Local PC path to undo out to</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string UnCheckOutItem(string ItemToUnCheckOut, string UnCheckOutPath, int Flags)
		{
			try
			{
				SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemToUnCheckOut, false);
				VSS_Item.UndoCheckout(UnCheckOutPath, Flags);
			}
			catch (Exception ex)
			{
				return ex.ToString();
			}
			return "";
		}
	
		/// <summary>
		/// Store the user's password for later reference
		/// </summary>
		/// <param name="Password">User's password</param>
		/// <returns>The stored password</returns>
		private string UserPassword(string Password)
		{
			// Assigns the field and returns the new value.
			return CurrentPassword = Password;
		}

		// Local utility function
		/// <summary>
		/// Convert a string to an array of bytes, if required by files
		/// </summary>
		/// <param name="stringToConvert">String to convert</param>
		/// <returns>Array of bytes</returns>
		public static byte[] ConvertStringToByteArray(string stringToConvert)
		{
			// UnicodeEncoding gives UTF-16 little-endian without a byte-order mark, two bytes per
			// character. For example, "ab" becomes 4 bytes.
			return (new UnicodeEncoding()).GetBytes(stringToConvert);
		}

		// Local utility function
		/// <summary>
		/// Write details to a specified file
		/// </summary>
		/// <param name="contents">Data to write</param>
		/// <param name="fileName">File to write to</param>
		/// <returns>Empty string, or the current Windows identity on failure</returns>
		public string writeFile(string contents, string fileName)
		{
			try
			{
				// The default StreamWriter writes UTF-8 and overwrites an existing file.
				StreamWriter writer = new StreamWriter(fileName);
				writer.Write(contents);
				writer.Close();
				return "";
			}
			catch(Exception)
			{
				// On failure the caller gets the Windows account name instead of the exception, so
				// a non-empty result here means failure but carries no detail.
				return WindowsIdentity.GetCurrent().Name;
			}
		}
	
		// Local utility function
		/// <summary>
		/// Write a file to disk then immediately perform a source safe add of the file
		/// </summary>
		/// <param name="strPath">project root directory</param>
		/// <param name="project">sourcesafe project path</param>
		/// <param name="newProjects">additional projects to assume below project</param>
		/// <param name="comment">description of operation</param>
		/// <param name="fileName">name of file to add in to sourcesafe</param>
		/// <param name="modDate">date of files last modification</param>
		/// <returns>String description of exception or empty string</returns>
		public string WriteToFileAndAdd(string strPath, string project, string newProjects, string comment, string fileName, System.DateTime modDate)
		{
			// The whole directory chain under strPath is created first. CreateDirectory does
			// nothing for folders that already exist.
			System.IO.Directory.CreateDirectory(strPath);

			//Ignore SCC files
			if(fileName != System.String.Empty && (new FileInfo(fileName).Extension.ToUpper() != ".SCC"))
			{

				//Create missing resource directories
				if(!new FileInfo(strPath + "\\" + fileName).Directory.Exists)
				{	new FileInfo(strPath + "\\" + fileName).Directory.Create();	}


				//Flag the file type for auto detection
				int flag = (int)new GarteRen.GarteRen().FlagFileTypeAuto();

				//Apply the file system dates before updating SourceSafe file
                new FileInfo(strPath + "\\" + fileName).LastWriteTime = modDate; 
                // The local and UTC setters act on the same timestamp. Setting UTC after local
                // overwrites it by treating modDate as UTC.
                new FileInfo(strPath + "\\" + fileName).LastWriteTimeUtc = modDate; 
                // The access times are set the same way, with the UTC setter last.
                new FileInfo(strPath + "\\" + fileName).LastAccessTime = modDate; 
                new FileInfo(strPath + "\\" + fileName).LastAccessTimeUtc = modDate; 

				// The file must already exist at strPath\fileName. This method only stamps its
				// dates and does not write any content.
				return AddItemEx(project, newProjects, strPath + "\\" + fileName, comment, flag );
			}
			return "";
		}

		//for creating folder on sourcesafe
		/// <summary>
		/// Add an item to the SourceSafe database, creating project folder if they 
		/// don't exist
		/// </summary>
		/// <param name="ParentProject">Parent project to add new projects / files to</param>
		/// <param name="newProjects">New projects to create</param>
		/// <param name="ItemToAdd">File to add into parent / new project</param>
		/// <param name="AddComment">Comment for add operation</param>
		/// <param name="Flags">See VSSFlags class</param>
		/// <returns>String description of exception or empty string</returns>
		public string AddItemEx(string ParentProject, string newProjects, string ItemToAdd,
			string AddComment, int Flags)
		{
			
			// Builds the project path one level at a time, with a '/' before each name, as
			// projects are created.
			string		newProjectPath		= "";

			//Split the individual projects to create
			if(newProjects != null && newProjects.IndexOf("\\") != -1)
			{
				// newProjects is expected to start with a backslash, so index 0 (the empty part
				// before it) is skipped. For example, "\A\B" creates A under ParentProject, then B
				// under ParentProject + "/A".
				string[] folders = newProjects.Split('\\');

				for(int i=1; i < folders.Length; i++)
				{
					try
					{
						// The created project's error text is discarded, so levels that already
						// exist do not stop the loop.
						CreateProject(ParentProject + newProjectPath, folders[i], AddComment);
					}
					catch{}	//skip any exceptions as major errors would've shown on login check
					newProjectPath = newProjectPath + "/" + folders[i];
				}
			}

			//Add resource to the last project created
			return AddItem(ParentProject + newProjectPath , ItemToAdd , AddComment, Flags );
		}

		/// <summary>
		/// Write contents to the specified file and check it into SourceSafe
		/// </summary>
		/// <param name="strPath">Path to local file</param>
		/// <param name="project">Project to put file in</param>
		/// <param name="inPath">File to check in</param>
		/// <param name="comment">Comment for check in operation</param>
		/// <param name="modDate">Date of file last updated</param>
		/// <returns>String description of exception or empty string</returns>
		public string WriteToFileAndCheckIn(string strPath, string project, string inPath, string comment, DateTime modDate)
		{
			//Apply the file system dates before updating SourceSafe file
			new FileInfo(inPath).LastWriteTime = modDate; 
			// The UTC setter follows the local one and overwrites it, so modDate ends up applied
			// as UTC.
			new FileInfo(inPath).LastWriteTimeUtc = modDate; 
			new FileInfo(inPath).LastAccessTime = modDate; 
			new FileInfo(inPath).LastAccessTimeUtc = modDate; 
			
			return CheckInItem(project , inPath , ref comment , 33919488);
		}

		/// <summary>
		/// Determine if a local directory can be written to, creating it if it does not exist
		/// </summary>		
		/// <param name="dir">Directory to check</param>
		/// <returns>True = Directory is writable; False = Not writable</returns>
		public bool testWriteAccess(string dir)
		{
			try
			{
				// Writes and deletes a probe file called test.txt. An existing file with that name
				// in dir is overwritten and then removed.
				if(new System.IO.DirectoryInfo(dir).Exists)
				{
					new System.IO.FileInfo(new System.IO.DirectoryInfo(dir).FullName + @"\test.txt").Create().Close();
					new System.IO.FileInfo(new System.IO.DirectoryInfo(dir).FullName + @"\test.txt").Delete();
				}
				else
				{
					// A missing directory is created first, so a true result means the directory
					// now exists.
					new System.IO.DirectoryInfo(dir).Create();
					new System.IO.FileInfo(new System.IO.DirectoryInfo(dir).FullName + @"\test.txt").Create().Close();
					new System.IO.FileInfo(new System.IO.DirectoryInfo(dir).FullName + @"\test.txt").Delete();
				}
			}
			catch(Exception)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Internal sub class to write to the local PC
		/// </summary>
		/// <param name="strPath">Path & file to write to</param>
		/// <param name="Buffer">Data to write</param>
		private void internalWriteToFile(string strPath, ref byte[] Buffer)
		{
			// The parent directory is created if it is missing. FileMode.Create then replaces any
			// existing file.
			FileInfo FInfo = new FileInfo(strPath);

			//Ensure directory exists
			if(!FInfo.Directory.Exists) FInfo.Directory.Create();

			FileStream fileStream = new FileStream(strPath, FileMode.Create);
			fileStream.Write(Buffer, 0, Buffer.Length );
			fileStream.Close();
		}

		// protoype to set files readonly... unused atm.
		private void SetReadonlyAtt(string file)
		{
			// Replaces all of the file's attributes with ReadOnly alone.
			System.IO.File.SetAttributes(file, System.IO.FileAttributes.ReadOnly);
		}

		/// <summary>
		/// Removes all files and subdirectories from the specified directory
		/// </summary>
		/// <param name="path">Path to clear and possibly remaking</param>
		/// <param name="andCreate">Boolean flag to reinstate empty folder</param>
		public void clearFolder(string path, bool andCreate)
		{
			try
			{
				// A missing path does nothing. Every error is swallowed, so callers can't tell a
				// partial delete from a full one.
				if(new System.IO.DirectoryInfo(path).Exists)
				{
					deleteDir(path);
					if(andCreate) new System.IO.DirectoryInfo(path).Create();
				}
			}
			catch(Exception){}
		}
				
		/// <summary>
		/// Recursively deletes sub folders
		/// </summary>
		/// <param name="path">Local path to delete</param>
		private void deleteDir(string path)
		{

			//Delete all files in current folder
			System.IO.DirectoryInfo di = new System.IO.DirectoryInfo(path);
			// Read-only files are cleared before deletion, because Delete throws on them.
			System.IO.FileInfo[] files = di.GetFiles();

			foreach(FileInfo file in files )
			{				
				try
				{
					if ((file.Attributes & FileAttributes.ReadOnly) != 0)
						file.Attributes -= FileAttributes.ReadOnly;

					file.Delete();
				}
				catch { /*ignore lock&shared access locations*/ }
			}

			// Each sub-folder is cleared on its own, and its failures are ignored, so one locked
			// file does not stop the others.
			DirectoryInfo[] subDirs = new System.IO.DirectoryInfo(path).GetDirectories();

			// Enter any sub directories recursively.....delete
			foreach( DirectoryInfo subDir in subDirs )
			{
				try
				{ 
					deleteDir(subDir.FullName);
				}
				catch {	/*ignore lock&shared access locations */ }
			}	
	
			// Folder is empty... nuke it too!
			new DirectoryInfo(path).Delete(true);

		}

		/// <summary>
		/// Dispose of the COM object cleanly
		/// </summary>
		/// <returns>String description of exception or empty string</returns>
		public string disposeObject()
		{
			try
			{
				// Releases the COM reference while VSS_Database still points to it. After this the
				// object must not be used, and OpenDB must be called again.
				Marshal.ReleaseComObject(VSS_Database);
				return "";
			}
			catch(Exception ex)
			{
				return ex.ToString();
			}
		}

		/// <summary>
		/// Pin versions to prevent propagating forward
		/// </summary>
		/// <param name="ItemPath">Project/File path to version</param>
		/// <param name="version">Version to pin</param>
		/// <returns>Empty string</returns>
		public string pin(string ItemPath, int version)
		{
			// Runs without try, so a bad path or COM error throws to the caller instead of coming
			// back as text.
			SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(ItemPath , false);

			SourceSafeTypeLib.VSSItem VSS_Parent = VSS_Item.Parent;
			SourceSafeTypeLib.VSSItem VSS_VersionItem = null;			

			//Get the version to pin
			foreach (SourceSafeTypeLib.VSSVersion VSS_Version in VSS_Item.get_Versions(0)) // all versions
			{	if(VSS_Version.VersionNumber == version) VSS_VersionItem = VSS_Version.VSSItem;			}

			//Pin
			if(VSS_VersionItem != null)
				VSS_Parent.Share(VSS_VersionItem,"",0);

			VSS_Parent = null;
			VSS_Item = null;
			return "";
		}
	
		/// <summary>
		/// Unpin versions to allow propagating forward to latest version
		/// </summary>
		/// <param name="itemPath">Project/File path to unpin</param>
		/// <returns>Latest version number</returns>
		public string unpin(string itemPath)
		{
			SourceSafeTypeLib.VSSItem VSS_Item = VSS_Database.get_VSSItem(itemPath , false);
			SourceSafeTypeLib.VSSItem VSS_Parent = VSS_Item.Parent;
			
			// Sharing this version back into the parent replaces the pinned one. The return value
			// is the item's VersionNumber, read after the share.
			VSS_Parent.Share(VSS_Item.get_Version(0),"",0);
			string returnValue  = VSS_Item.VersionNumber.ToString();

			VSS_Item = null;
			VSS_Parent = null;
			return returnValue;

		}
		
	}
}
