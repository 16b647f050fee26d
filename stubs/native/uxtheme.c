/* Stand-in for Windows' uxtheme.dll SetWindowTheme (clsControles.DisableVisualStyles), which Linux lacks:
 * Mono draws its own controls, so there is no theme to take off; the call answers S_OK. */
int SetWindowTheme(void *hwnd, const char *app_name, const char *id_list) {
    (void)hwnd; (void)app_name; (void)id_list;
    return 0;
}
