#ifndef LIB_H
#define LIB_H

#ifdef __cplusplus
extern "C" {
#endif
int lib_add(int a, int b);
#ifdef __cplusplus
}
#endif

#endif
