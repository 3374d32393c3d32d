/*
 * Supplies a fixed pair of descriptive skin strings.
 */
using System;

namespace DevExpress.UserSkins {
    public class GalvatorSkinProject {
        public GalvatorSkinProject() {
            
        }
        /// <summary>
        /// Each read returns a fresh array, so edits by callers never persist.
        /// </summary>
        public String[] SkinInfo1 { get { return new String[] { "Galvator Skin", "galvator skin." }; } }

    }
}
