using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace aaup_gui.Themes
{
	/// <summary>
    /// Interface to expose the come collection.
    /// </summary>
    public interface IThemeCollection : ICollection<ITheme>
    {
        /// <summary>
        /// Index to itheme type.
        /// </summary>
        /// <param name="index">Index from the collection.</param>
        /// <returns></returns>
        ITheme this[int index] { get; }
    }
}
