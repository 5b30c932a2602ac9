/*
 * Keeps the name of the active theme and applies it by placing that theme's resource dictionary in
 * slot 0 of the application's merged dictionaries, then raising ThemeChanged. Setting ActiveTheme
 * to a new name triggers the swap. NextTheme cycles through the theme collection, which is created
 * lazily and given this manager.
 */
using System;
using System.Windows;
using System.Windows.Input;

namespace aaup_gui.Themes
{
    public class FXThemeManager : IThemeManager
    {
        private IThemeCollection themes;
        private string activeTheme;

        public event EventHandler ThemeChanged;

        public void NextTheme()
        {
            // Picks the theme after the active one, wrapping to the first: with themes A, B, C and
            // C active, i reaches 3, the loop stops and A is kept; an unknown active name also
            // gives A.
            ITheme theme = this.Themes[0];
            for (int i = 0; i < this.Themes.Count; i++)
            {
                if (this.ActiveTheme == this.Themes[i].Name)
                {
                    i++;
                    if (i >= this.Themes.Count)
                    {
                        break;
                    }
                    theme = this.Themes[i];
                    break;
                }
            }
            this.ActiveTheme = theme.Name;
        }

        public void UpdateActiveTheme()
        {
            bool applied = false;
            App.Current.EnsureMergedDictionaries();
            // The loop does not stop at a match, so with duplicate names the last match wins.
            foreach (FXTheme theme in this.Themes)
            {
                if (this.activeTheme == theme.Name)
                {
                    App.Current.Resources.MergedDictionaries[0] = theme.ResourceDictionary;
                    applied = true;
                }
            }
            // An unknown but non-empty name falls back to the first theme; an empty name or no
            // themes leaves an empty dictionary in the slot.
            if (!applied && (!string.IsNullOrEmpty(this.activeTheme) && (this.themes.Count != 0)))
            {
                App.Current.Resources.MergedDictionaries[0] = this.themes[0].ResourceDictionary;
                applied = true;
            }
            if (!applied)
            {
                App.Current.Resources.MergedDictionaries[0] = new ResourceDictionary();
            }
            this.OnThemeChanged();
        }

        protected virtual void OnThemeChanged()
        {
            if (this.ThemeChanged != null)
            {
                this.ThemeChanged(this, EventArgs.Empty);
            }
        }

        public string ActiveTheme
        {
            get
            {
                return this.activeTheme;
            }
            set
            {
                // Only a changed name reapplies the theme and raises ThemeChanged.
                if (this.activeTheme != value)
                {
                    this.activeTheme = value;
                    this.UpdateActiveTheme();
                }
            }
        }

        public ICommand NextThemeCommand
        {
            get
            {
                // Each read returns a new command instance.
                return new Commands.DelegateCommand(new SimpleEventHandler(this.NextTheme));
            }
        }

        public IThemeCollection Themes
        {
            get
            {
                if (this.themes == null)
                {
                    this.themes = new FXThemeCollection(this);
                }
                return this.themes;
            }
        }
    }
}
