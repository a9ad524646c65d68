/*
 * Sets the configuration interface, then initializes the inherited manager from an optional file
 * path.
 */
using RenleTro;

namespace AlbeRia {
	public class AppConfigManager : AppConfigurationManager {
		public static void Init(string filepath = null) {
			ApplicationConfigurationInterface =  new ZalreroConfigurationInterface();

			AppConfigManager.Initialize(filepath);
		}
	}
}
