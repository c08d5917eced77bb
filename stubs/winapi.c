/* Stand-in for the Windows DLLs advapi32.dll and kernel32.dll, which Mono can't load here.
   It holds only the two calls security.vb declares; whether the user is admin and elevated
   still comes from WindowsPrincipal and WindowsIdentity.
   Built as libadvapi32.so and libkernel32.so beside the exe (see stubs/start). */
#include <stdint.h>

int OpenProcessToken(intptr_t process, uint32_t access, intptr_t *token)
{
    (void)process;
    (void)access;
    *token = 1;
    return 1;
}

int CloseHandle(intptr_t handle)
{
    (void)handle;
    return 1;
}
