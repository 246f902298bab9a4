#include "app.h"
#include "lib.h"

int main()
{
    int total = lib_add(app_base(), 2) + lib_add(3, 4) + lib_add(5, 6) + lib_add(7, 8) + lib_add(9, 10);
    return total > 0 ? 0 : 1;
}
