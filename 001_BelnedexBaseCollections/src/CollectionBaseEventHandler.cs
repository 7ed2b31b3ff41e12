/*
 * Declares an event handler delegate that takes a sender object and EventArgs.
 */
using System;
using System.Security.Permissions;

namespace Belnedex.BaseCollections
{
	public delegate void CollectionBaseEventHandler(object sender,EventArgs e);
}
