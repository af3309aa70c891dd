/*
 * Holds the web addresses used for buying, contact, support, update download and licence checks,
 * as static strings; three of them are templates with {0} and {1} slots to fill.
 */
namespace paintWindow.Connection
{
	public static class ExternalUrls
	{
		public static string BuyNow = "https://www.editorvendor.example/image-editor.html";
        public static string Contact = "https://editorvendor.example/contact.php";
        public static string Domain = "https://www.editorvendor.example/";
        /// <summary>
        /// This is the only address outside the vendor domain.
        /// </summary>
        public static string checkconnetion = "https://www.google.com/";
        public static string LiveChatURL = "https://www.editorvendor.example/chatnow.html";
        public static string Support = "https://www.editorvendor.example/Lansatia-Faq/image-editor-faq.html";
        /// <summary>
        /// The mac value goes in slot {0} and the key in slot {1}, the same order as
        /// FullDaysReamining.
        /// </summary>
        public static string TrialDaysReamining = "https://www.editorvendor.example/image_editor_service/30day.php?mac={0}&key={1}";
		public static string updateSoftUrl = "https://www.editorvendor.example/image_editor_service/usa/LansaTia_Image_Editor_silent.exe";
        public static string UpdateVersion = "https://www.editorvendor.example/image_editor_service/update.php";
        public static string FullDaysReamining = "https://editorvendor.example/image_editor_service/365datediff.php?mac={0}&key={1}";
        /// <summary>
        /// The slot order is reversed here: the key goes in {0} and the mac in {1}.
        /// </summary>
        public static string FullVersionRegister = "https://editorvendor.example/image_editor_service/verify.php?key={0}&mac={1}";		
	}
}
