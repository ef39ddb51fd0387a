/*
 * Holds one contact's identity and display data for an account, plus run-time status, server
 * presence and avatar. Under binary serialization only the owning account, user ID and group name
 * are saved. Every other field is NonSerialized and comes back null or default, and the
 * OnDeserialized callback then resets status to Offline and the avatar to the default picture.
 */
using System;
using System.Drawing;

namespace GARVAVIK
{
	[Serializable]
	public class ContactInfo
	{
		#region Data Members

		private AccountInfo accInfo;
		
		/// <summary>
		/// With accInfo and groupName, one of the three fields kept when the contact is serialized.
		/// </summary>
		private string userID;
		
		/// <summary>
		/// Email and the name fields below are not saved, so a loaded contact has them null until
		/// they are set again.
		/// </summary>
		[NonSerialized] private string email;

		[NonSerialized] private string screenName;

		[NonSerialized] private string nickName;

		[NonSerialized] private string lastName;

		[NonSerialized] private string firstName;

		private string groupName;
		
		[NonSerialized] private object contactTag;

		/// <summary>
		/// The constructor does not set this field, so it stays null until GroupEx is assigned.
		/// </summary>
		[NonSerialized] private string groupNameEx;

		#endregion

		#region Run-time Data Members

		/// <summary>
		/// Deserialization runs neither constructors nor field initializers, so OnDeserialized
		/// sets a loaded contact to Offline.
		/// </summary>
		[NonSerialized] private ContactStatus status = ContactStatus.Offline;

		/// <summary>
		/// Not saved; after loading it reads false because that is the bool default, not because
		/// the initializer ran.
		/// </summary>
		[NonSerialized] private bool onServer = false;

		/// <summary>
		/// Set again to the default picture by OnDeserialized after loading.
		/// </summary>
		[NonSerialized] private Image avatar = GARVAVIK.Properties.Resources.noavatar;

		#endregion
		
		/// <summary>
		/// Sets every data field except groupNameEx, storing the arguments as given with no null
		/// checks.
		/// </summary>
		public ContactInfo(AccountInfo _ai, string _userID, string _email, string _screenName, string _nickName, string _lastName, string _firstName, string _group, object _tag)
		{
			accInfo = _ai;
			userID = _userID;
			email = _email;
			screenName =_screenName;
			nickName = _nickName;
			lastName = _lastName;
			firstName = _firstName;
			groupName = _group;
			contactTag = _tag;
		}

		[System.Runtime.Serialization.OnDeserialized]
		private void OnDeserialized(System.Runtime.Serialization.StreamingContext context)
		{
			status = ContactStatus.Offline;
			avatar = GARVAVIK.Properties.Resources.noavatar;
		}

		#region Data Properties
		
		/// <summary>
		/// Read-only, so a contact stays tied to the account it was created with.
		/// </summary>
		public AccountInfo AccountInfo
		{
			get { return accInfo; }
		}

		public string UserID
		{
			get { return userID; }
			set { userID = value; }
		}

		public string Email
		{
			get { return email; }
			set { email = value; }
		}

		public string ScreenName
		{
			get { return screenName; }
			set { screenName = value; }
		}
		
		public string NickName
		{
			get { return nickName; }
			set { nickName = value; }
		}
		
		public string LastName
		{
			get { return lastName; }
			set { lastName = value; }
		}
		
		public string FirstName
		{
			get { return firstName; }
			set { firstName = value; }
		}

		/// <summary>
		/// Not saved, so it is null after loading.
		/// </summary>
		public object Tag
		{
			get { return contactTag; }
			set { contactTag = value; }
		}

		public ContactStatus Status
		{
			get { return status; }
			set { status = value; }
		}

		public string Group
		{
			get { return groupName; }
			set { groupName = value; }
		}
		
		public bool OnServer
		{
			get { return onServer; }
			set { onServer = value; }
		}

		public string GroupEx
		{
			get { return groupNameEx; }
			set { groupNameEx = value; }
		}
		
		public Image Avatar
		{
			get { return avatar; }
			set { avatar = value; }
		}

		#endregion
		
		
	}
}
